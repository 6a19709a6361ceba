using System;
using System.Collections;
using Microsoft.Win32;
using System.Windows.Forms;  
using ESRI.ArcGIS.esriSystem;  

namespace RenmeLix.Analysis
{
	/// <summary>
	/// Summary description for CVDecisionTool.
	/// </summary>
	public class CVDecisionTool
	{
		/// <summary>
		/// All decision tools are registered under this component category; GetTools lists the
		/// members of the same category.
		/// </summary>
		protected const string CATEGORY_ID = "{5CDA2CDA-EE8E-43ed-AA90-F662E555EF58}";

		// not instantiable
		protected CVDecisionTool()
		{
		}

		/// <summary>
		/// Registers the specified object as a decision tool.
		/// </summary>
		/// <param name="regKey"></param>
		public static void Register( string regKey )
		{			
			//Add the CATID of the Decision Tool to the object's registry key.
			string catidKey = null;
			// Removes the "HKEY_LOCAL_MACHINE" prefix, leaving "\Software\Classes\..."; the key is
			// then created under ClassesRoot. Only permission errors are passed on.
			catidKey = regKey.Substring("HKEY_LOCAL_MACHINE".Length) + "\\Implemented Categories" + "\\" +
				CATEGORY_ID;
			try
			{
				Registry.ClassesRoot.CreateSubKey( catidKey );
			}
			catch (System.Security.SecurityException ex)
			{
				throw new Exception("You do not have the required permissions to register the class.", ex);
			}
			catch (UnauthorizedAccessException ex)
			{
				throw new Exception("You do not have the required permissions to register the class.", ex);
			}
			catch ( Exception )
			{
				// eat the error
			}
		}

		/// <summary>
		/// Unregisters the specified object.
		/// </summary>
		/// <param name="regKey"></param>
		public static void Unregister( string regKey )
		{
			string catidKey = null;
			// Length-1 removes the same prefix as Register does, keeping the leading backslash.
			catidKey = regKey.Substring("HKEY_LOCAL_MACHINE\\".Length - 1)
				+ "\\Implemented Categories" + "\\" + CATEGORY_ID;

			try
			{
				Registry.ClassesRoot.DeleteSubKeyTree( catidKey );
			}
			catch (System.Security.SecurityException ex)
			{
				throw new Exception("You do not have the required permissions to unregister the class.", ex);
			}			
			catch ( Exception )
			{
				// eat the error
			}
		}

		/// <summary>
		/// CATID of all decision tools
		/// </summary>
		public static string CategoryID
		{
			get
			{
				return CATEGORY_ID;
			}
		}
	}


	/// <summary>
	/// Summary description for CVDecisionToolFactory.
	/// </summary>
	public class CVDecisionToolFactory
	{
		private string _sFolder;

		/// <summary>
		/// Constructor - specify a folder to look for .dll's
		/// </summary>
		/// <param name="sFolder"></param>
		public CVDecisionToolFactory(string sFolder)
		{
			_sFolder = sFolder;
		}

		/// <summary>
		/// Constructor
		/// </summary>
		public CVDecisionToolFactory()
		{
			_sFolder = "";
		}

		/// <summary>
		/// Get visible decision tools
		/// </summary>
		/// <returns></returns>
		public ICollection GetTools()
		{
			ArrayList arrObjs = new ArrayList();

			ESRI.ArcGIS.esriSystem.ICategoryFactory oFactory = null;
			ESRI.ArcGIS.esriSystem.UID oUID = null;
			object aoObj = null;
			ICVDecisionTool oTool = null;
			try
			{
				oUID = new ESRI.ArcGIS.esriSystem.UIDClass();
				oUID.Value = CVDecisionTool.CategoryID;
				oFactory = new ESRI.ArcGIS.esriSystem.CategoryFactoryClass();
				oFactory.CategoryID = oUID;
				// CreateNext creates each registered class in the category and returns null when
				// there are no more.
				aoObj = oFactory.CreateNext();
				while ( aoObj != null )
				{
					if ( aoObj is ICVDecisionTool )
					{
						oTool = (ICVDecisionTool) aoObj;
						arrObjs.Add( oTool );
					}
					aoObj = oFactory.CreateNext();
				}
				if ( _sFolder != "" )
				{
					if ( System.IO.Directory.Exists( _sFolder ) )
					{
						// Tools already found in the category are passed as the exclusion list, so
						// folder copies of them are skipped. Folders are searched down to 5
						// levels.
						arrObjs.AddRange( GetToolsInFolder( _sFolder, arrObjs, 5 ) );
					}
				}
			}
				// eat any errors
			catch ( Exception ) { }
			return arrObjs;
		}

		/// <summary>
		/// Walk the specified folder structure looking for .dll's that contain
		/// our desired interface
		/// </summary>
		/// <param name="sFolder"></param>
		/// <param name="bRecursive"></param>
		/// <returns></returns>
		public ICollection GetToolsInFolder( string sFolder, bool bRecursive )
		{
			if ( bRecursive )
			{
				return GetToolsInFolder ( sFolder, new ArrayList(), 5 );
			} 
			else
			{
				return GetToolsInFolder ( sFolder, new ArrayList(), 0 );
			}
		}
		/// <summary>
		/// iRecurse is the number of folder levels left to search; 0 searches only sFolder. Every
		/// error is swallowed, so a bad file or folder only leaves out its own tools.
		/// </summary>
		private ICollection GetToolsInFolder( string sFolder, IList exclude, int iRecurse )
		{
			System.IO.DirectoryInfo oFolder = null;
			ArrayList arrObjs = new ArrayList();
			ICollection arrObjs2 = null;
			System.Reflection.Assembly oAssni = null;	
			ICVDecisionTool oTool = null;

			try 
			{
				oFolder = new System.IO.DirectoryInfo( sFolder );
				foreach ( System.IO.FileInfo sFile in oFolder.GetFiles("*.dll") )
				{
					try 
					{
						oAssni = System.Reflection.Assembly.LoadFrom( sFile.FullName );
						foreach ( Type type in oAssni.GetTypes() ) 
						{
							try 
							{
								// The interface is matched by its full name string, so a type
								// implementing an interface of the same name from another assembly
								// also matches.
								if ( type.GetInterface(typeof(ICVDecisionTool).FullName) != null ) 
								{
									oTool = (ICVDecisionTool) oAssni.CreateInstance( type.FullName );
									if ( !this.Contains( exclude, oTool ) )
									{
										arrObjs.Add( oTool );
									}
								}
							} 
							catch ( Exception ) 
							{ 
								// eat the error
							}
						}		
					} 
					catch ( Exception ) 
					{ 
						// eat the error; we will try this .dll next time
					}
				}
				if ( iRecurse > 0 )
				{
					foreach( System.IO.DirectoryInfo sSubFolder in oFolder.GetDirectories() )
					{
						oFolder = sSubFolder;
						// Only tools found in this folder are excluded in subfolders, not those
						// from the caller's exclusion list.
						arrObjs2 = GetToolsInFolder( sSubFolder.FullName, arrObjs, iRecurse - 1);
						arrObjs.AddRange( arrObjs2 );
					}
				}
			}
			catch ( Exception ) 
			{ 
				// eat the error
			}
			return arrObjs;
		}

		/// <summary>
		/// Tools count as the same when their CLSIDs are equal, so two instances of one class are
		/// treated as duplicates.
		/// </summary>
		private bool Contains( ICollection tools, ICVDecisionTool tool )
		{
			foreach( object obj in tools )
			{
				if (((ICVDecisionTool)obj).CLSID.Equals( tool.CLSID ))
				{
					return true;
				}
			}
			return false;
		}

	}
}
