/*
 * Reads a geoprocessing tool's input parameters out of a toolbox file into a CustomScript
 * definition, and runs such a definition through one shared static geoprocessor. ReadCustomToolBox
 * splits a path of the form folder\Toolbox.tbx\ToolName, opens the toolbox, and copies the
 * matching tool's input parameters into a new CustomScript. ExecuteCustomTool creates the
 * geoprocessor on first use, adds each toolbox path to it, passes the parameter values in order,
 * and retries once after recycling toolboxes if the call raises a COMException. Passing a null
 * definition instead runs Cleanup, which removes the recorded toolboxes and releases the
 * geoprocessor so the next run starts fresh.
 */
using System;
using System.IO;
using System.Collections;
using System.Collections.Generic;
using System.Runtime.InteropServices;

using ESRI.ArcGIS.esriSystem;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Geoprocessing;

using RenmeLix.Utility;
using RenmeLix.Analysis;


namespace RenmeLix.Scene
{
    /// <summary>
    /// Helper class for reading custom toolbox definition and for executing that custom tool.
    /// </summary>
    /// <example>How to read a custom tool definition:
    /// CVCustomScripts.ReadCustomToolBox(@"C:\Temp\toolbox.tbx\HelloWorld");
    /// </example>
    /// <example>How to excute a custom tool:
    /// CVCustomScripts.ExecuteCustomTool(toolDefintion, analysis)
    /// </example>
    public partial class CVCustomScripts
    {
        /// <summary>
        /// Toolbox paths already added to _gp; checked before later AddToolbox calls, and emptied
        /// and nulled together with _gp by Cleanup.
        /// </summary>
        static RenmeLix.Utility.UniqueArrayList _addedToolBoxes;
        /// <summary>
        /// Shared by every call, created by the first ExecuteCustomTool after startup or after
        /// Cleanup.
        /// </summary>
        static ESRI.ArcGIS.Geoprocessing.IGeoProcessor2 _gp;

        #region public methods
        /// <summary>
        /// Reads custom tool definition from a python custom tool.
        /// </summary>
        /// <param name="ScriptName">Path to the script which is to be read. 
        /// This has to be a full path ending with Toolbox.tbx/ToolName</param>
        /// <returns>The tool definition, or null if it could not be read</returns>
        public static ICVCustomScriptDefinition ReadCustomToolBox(string ScriptName)
        {
            if (String.IsNullOrEmpty(ScriptName))
                return null;

            ICVCustomScriptDefinition script = null;
            string tbxFolder, tbxName;

            // With the example path C:\Temp\toolbox.tbx\HelloWorld this gives toolname HelloWorld,
            // tbx C:\Temp\toolbox.tbx, tbxFolder C:\Temp and tbxName toolbox.
            string toolname = System.IO.Path.GetFileName(ScriptName);
            string tbx = System.IO.Path.GetDirectoryName(ScriptName);
            tbxFolder = System.IO.Path.GetDirectoryName(tbx);
            tbxName = System.IO.Path.GetFileNameWithoutExtension(tbx);

            // The .tbx is checked as a file, not a folder; if either check fails the method
            // returns null without opening anything.
            if (Directory.Exists(tbxFolder) && File.Exists(tbx))
            {
                ToolboxWorkspaceFactory twf = new ToolboxWorkspaceFactoryClass();
                IVariantArray args = new VarArrayClass();

                // These opens sit outside the try, so an error here reaches the caller instead of
                // turning into a null result.
                IToolboxWorkspace tbxws = (IToolboxWorkspace)twf.OpenFromFile(tbxFolder, 0);
                IGPToolbox gpbox = tbxws.OpenToolbox(tbxName);

                try
                {
                    IEnumGPTool tools = gpbox.Tools;
                    IGPTool tool = tools.Next();

                    // The loop does not stop at a match and the name comparison is case-sensitive,
                    // so a later tool with exactly the same name would replace the earlier
                    // definition.
                    while (tool != null)
                    {
                        if (toolname == tool.Name)
                        {
                            IArray Params = tool.ParameterInfo;

                            // Rebuilding the path as tbx\toolname lets CustomScript split it back
                            // into its Toolbox and ToolName properties.
                            CustomScript cs = new CustomScript(Path.Combine(tbx, tool.Name));                            
                            cs.ToolboxAlias = gpbox.Alias;

                            for (int i = 0; i < Params.Count; i++)
                            {
                                IGPParameter param = (IGPParameter)Params.get_Element(i);
                                ICVScriptParameter p = new CVScriptParameter(param.Name, param.DataType.Name);
                                // Only input parameters are kept, in ParameterInfo order;
                                // ExecuteCustomTool passes values by position in this same order.
                                if(param.Direction == ESRI.ArcGIS.Geoprocessing.esriGPParameterDirection.esriGPParameterDirectionInput)
                                cs.AddParameter(p);
                            }

                            script = cs;
                        }

                        tool = tools.Next();
                    }
                        

                    return script;
                }                    
                catch (System.Exception e)
                {
                    // Any error while listing tools or reading parameters yields null; the finally
                    // block still releases the toolbox workspace.
                    return null;
                }
                finally
                {
                    if (tbxws != null)
                    {
                        System.Runtime.InteropServices.Marshal.ReleaseComObject(tbxws);
                    }
                }
            }

            return script;
        }

        /// <summary>
        /// Executes custom python tool
        /// </summary>
        /// <param name="script">Custom tool definition</param>
        /// <param name="Analysis">Analysis</param>
        /// <returns>Tool output</returns>
        public static object ExecuteCustomTool(ICVCustomScriptDefinition script, ICVAnalysis Analysis)
        {                        
            // A null definition means teardown rather than execution.
            if (script == null)
            {
                Cleanup();
                return null;
            }

            string toolbox = script.Toolbox;
            string toolname = script.ToolName;
            // Qualifies the tool with its toolbox alias, e.g. HelloWorld with alias mytools
            // becomes HelloWorld_mytools.
            if (!String.IsNullOrEmpty(script.ToolboxAlias))
                toolname += "_" + script.ToolboxAlias;

            IVariantArray args = new VarArrayClass();

            System.Collections.ArrayList Params = new System.Collections.ArrayList(script.Parameters);
            object ToolOutput = null;

            if (_addedToolBoxes == null)
                _addedToolBoxes = new UniqueArrayList();

            // A brand-new geoprocessor always gets the toolbox; an existing one gets it only if
            // the path is not yet recorded.
            if (_gp == null)
            {
                _gp = new GeoProcessorClass();
                _gp.AddToolbox(toolbox);
            }
            else 
            {
                //workaround for a case where custom tool gets rereferenced on the disk, 
                //causing gp crash. We need to refernce tool only once. 
                if(!_addedToolBoxes.Contains(toolbox))
                    _gp.AddToolbox(toolbox);
            }
            // Recorded so later runs skip re-adding it and Cleanup can remove it.
            _addedToolBoxes.Add(toolbox);

                  
            // Despite its name, isDone true means run the tool again; it is set false after
            // success and before rethrowing. Trace: first COMException recycles toolboxes and sets
            // RetryToolbox, the loop repeats, and a second COMException is rethrown.
            bool isDone = true;
            bool RetryToolbox = false;  // this is for retrying toolbox if an ESRI 
                                        // script still has it open

            foreach (ICVScriptParameter p in Params)
            {
                // Values are taken in the parameter order built by ReadCustomToolBox; null values
                // are passed as they are.
                args.Add(p.ParameterValue);
            }

            try
            {
                do{
                    try
                    {
                        IGeoProcessorResult2 results = (IGeoProcessorResult2)_gp.Execute(toolname, args, null);
                        isDone = false;
                        ToolOutput = results.ReturnValue;
                    }
                    catch (System.Runtime.InteropServices.COMException comex)
                    {
                        int errorcode = comex.ErrorCode;
                        if (!RetryToolbox)
                        {
                            // ok, some ESRI script still has the user script opened - we need to recycle all 
                            // scripts to clear out any file locks
                            RemoveAllCustomToolboxes(Analysis, _gp);
                            _gp.AddToolbox(toolbox);
                            RetryToolbox = true;
                        }
                        else
                        {
                            isDone = false;
                            throw;
                        }
                    }
                } while (isDone);
            }
            catch (System.Exception ex)
            {
                throw ex;
            }
            finally
            {
                // The argument array is released whether the tool succeeded or threw.
                System.Runtime.InteropServices.Marshal.ReleaseComObject(args);
            }
            return ToolOutput;
        }
        #endregion public methods
     
        static void Cleanup()
        { 
        if(_gp!=null)
        {
            if (_addedToolBoxes != null)
            {
                // Each removal error is swallowed so every recorded toolbox is still attempted.
                foreach (string tbx in _addedToolBoxes)
                {
                    try
                    {
                        _gp.RemoveToolbox(tbx);
                    }
                    catch (System.Exception ex)
                    {
                    }
                }
                _addedToolBoxes.Clear();
                _addedToolBoxes = null;
            }

            // Nulling _gp after release makes the next ExecuteCustomTool build a new geoprocessor
            // and add its toolbox again.
            System.Runtime.InteropServices.Marshal.ReleaseComObject(_gp);
            _gp = null;
        }
        }
    }   

 /// <summary>
 /// Represents a custom tool definition and its parameters
 /// </summary>
    public class CustomScript : ICVCustomScriptDefinition
    {
        private string _Name;
        private System.Collections.ArrayList _Params;
        private string _tbx;
        private string _toolName;
        private string _tbxAlias;

        /// <summary>
        /// sName is the full tool path; the folder part becomes Toolbox and the last segment
        /// becomes ToolName, while the alias starts empty until ReadCustomToolBox sets it.
        /// </summary>
        public CustomScript(string sName)
        {
            _Name = sName;
            _Params = new System.Collections.ArrayList();
            string toolname = System.IO.Path.GetFileName(sName);
            _tbx = System.IO.Path.GetDirectoryName(sName);
            _toolName = toolname;
            _tbxAlias = String.Empty;

        }

        ~CustomScript()
        {
            _Params.Clear();
            _Params = null;
        }

        public Int32 ParameterCount
        {
            get { return _Params.Count; }
        }
        public string Name
        {
            get { return ScriptName; }
        }
        public string ScriptName
        {
            get { return _Name; }
        }
        public string Toolbox
        {
            get { return _tbx; }
        }
        public string ToolboxAlias
        {
            get { return _tbxAlias; }
            set { _tbxAlias = value; }
        }
        public string ToolName
        {
            get { return _toolName; }
        }
        public ICVScriptParameter GetParameter(Int32 iIndex)
        {
            // Index must be below ParameterCount, otherwise ArrayList throws
            // ArgumentOutOfRangeException.
            return (ICVScriptParameter)_Params[iIndex];
        }

        public string Declaration
        {
            get { return ScriptLine; }
        }

        public string ScriptLine
        {
            get
            {
                // Example: name C:\Temp\toolbox.tbx\HelloWorld with parameters declaring a and b
                // gives C:\Temp\toolbox.tbx\HelloWorld (a,b); with no parameters it gives the name
                // followed by " ()".
                string ret = _Name + " (";

                foreach (ICVScriptParameter p in _Params)
                {
                    ret += p.Declaration + ",";
                }

                // Trims the comma left after the last parameter; with no parameters the string
                // ends in "(" and nothing is trimmed.
                if (ret.EndsWith(","))
                    ret = ret.Substring(0, ret.Length - 1);
                ret += ")";
                return ret;
            }
        }

        public System.Collections.ICollection Parameters
        {
            get
            {
                // Returns the internal list itself, which is why ExecuteCustomTool copies it into
                // a new ArrayList before reading it.
                return _Params;
            }
        }
          
        public void AddParameter(ICVScriptParameter aParam)
        {
            _Params.Add(aParam);
        }
    }
}
