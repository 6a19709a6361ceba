using System;
using System.Reflection;
using System.Runtime.InteropServices;

//
// General Information about an assembly is controlled through the following 
// set of attributes. Change these attribute values to modify the information
// associated with an assembly.
//
[assembly: AssemblyTitle("ObriTix")]
[assembly: AssemblyDescription("Active Control ObriTix Active X Control Server")]
[assembly: AssemblyConfiguration("")]
[assembly: AssemblyCompany("Contoso Graphics")]
[assembly: AssemblyProduct("ObriTix")]
[assembly: AssemblyCopyright("")]
[assembly: AssemblyTrademark("")]
[assembly: AssemblyCulture("")]    
// The strong-name key file tsKEYS.snk is not in the repository, so the assembly is built unsigned.
// [assembly: AssemblyKeyFile("..\\tsKEYS.snk")]

//
// Version information for an assembly consists of the following four values:
//
//      Major Version
//      Minor Version 
//      Build Number
//      Revision
//
[assembly: AssemblyVersion("5.5.0.0")]

[assembly: ComVisible(false)]
