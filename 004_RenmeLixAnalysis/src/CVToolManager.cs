using ESRI.ArcGIS;
using ESRI.ArcGIS.esriSystem;
using Microsoft.Win32;
using System;
using System.Reflection;
using System.Collections;
using System.Runtime.InteropServices;
using System.Runtime.CompilerServices;
using RenmeLix.Utility;

namespace RenmeLix.Analysis
{
	/// <summary>
	/// Holds the decision tools found in the tool folder plus placeholder holders for saved
	/// settings whose tool is absent; a tool's CLSID is unique within the list.
	/// </summary>
	internal class CVToolManager : ICVToolManager, ICollection, IEnumerable
	{
		private ICVAnalysis _Analysis;
		public CVToolManager(ICVAnalysis an)
		{
			_Analysis=an;
			//Add category to registry
			MakeToolCategory();
			// Tools are only loaded here; they are not started or given settings until Initialize
			// is called.
			LoadTools();
		}

		/// <summary>
		/// our CLSIDs for .Net components are guids we generate
		/// they don't have any presence in the registry and 
		/// can't be created by CoCreateInstance(Ex) for example
		/// 
		/// this method adds our category to the system Components Category key
		/// this way our tools will show up in the category list of any
		/// forms that enumerate tools that way
		/// </summary>
		private void MakeToolCategory()
		{
			// Writing under HKEY_CLASSES_ROOT can fail without enough rights; any failure is
			// swallowed so the manager still builds and the tools still load.
			try
			{
				RegistryKey componentCategoryReg = Registry.ClassesRoot.OpenSubKey("Component Categories",true);
				// CreateSubKey opens the key if it already exists, so running this on every
				// construction does not duplicate the category.
				RegistryKey cvDecisionToolReg = componentCategoryReg.CreateSubKey(CVDecisionTool.CategoryID);
				// "409" is the locale id for US English, under which the category's display name
				// is read.
				cvDecisionToolReg.SetValue("409","RenmeLix Decision Tools");
				cvDecisionToolReg.Close();
				componentCategoryReg.Close();
			}
			catch(Exception)
			{
			}
		}

		/// <summary>
		/// A tool is activated when the saved status has no entry for its CLSID or the entry
		/// converts to 1; any other stored value leaves it inactive. Activation goes through the
		/// license provider rather than the tool itself.
		/// </summary>
		private void StartTools()
		{
			ICVLicenseProvider licenseProvider=null;
			System.Collections.IDictionary props=null;

			licenseProvider = this.Analysis.Application.LicenseProvider;
			props = this.Analysis.GetExtendedProperties("DecisionToolStatus");

			foreach (ICVDecisionTool tool in _Tools)
			{
				if (props.Contains(tool.CLSID))
				{
					// Convert.ToInt32 throws if the stored value is not numeric, which stops the
					// loop for the remaining tools.
					if (Convert.ToInt32(props[tool.CLSID]) == 1)
					{
						licenseProvider.ActivateTool(this.Analysis,tool);
					}
				}
				else
				{
					licenseProvider.ActivateTool(this.Analysis,tool);
				}

			}

		}

		//load any tools found by the tool factory
		private void LoadTools()
		{
			CVDecisionToolFactory factory = null;
			factory = new CVDecisionToolFactory(CVInfo.DecisionToolFolder);
			_Tools.AddRange(factory.GetTools());
		}

		private ArrayList _Tools=ArrayList.Synchronized(new ArrayList());
		private Hashtable _Settings=Hashtable.Synchronized(new Hashtable());

		public ICVAnalysis Analysis
		{
			get
			{
				return _Analysis;
			}
			set
			{
				_Analysis=value;
			}
		}

		/// <summary>
		/// The key may be a tool, returned as is, a name matched case-insensitively, or a Guid
		/// CLSID; any other key type, or no match, gives null.
		/// </summary>
		public ICVDecisionTool this[Object Key]
		{
			get
			{
				int idx=0;
				if (Key is ICVDecisionTool)
				{
					return (ICVDecisionTool)Key;
				}
				idx=IndexOf(Key);
				if (idx>=0)
				{
					return (ICVDecisionTool)_Tools[idx];
				}
				return null;
			}
		}

		/// <summary>
		/// fetch the settings for the tool with the given id 
		/// </summary>
		/// <param name="ID"></param>
		/// <returns></returns>
		public System.Collections.IDictionary GetToolSettings(Guid ID)
		{
			return (System.Collections.IDictionary) _Settings[ID];
		}

		/// <summary>
		/// assign a set of settings for a tool
		/// </summary>
		/// <param name="ID"></param>
		/// <param name="Value"></param>
		public void SetToolSettings(Guid ID, System.Collections.IDictionary Value)
		{
			// Settings for an unknown id get a holder entry, so the id stays in the tool list and
			// Initialize still loads its settings.
			if (this.GetTool(ID)==null)
			{
				this.Add(new ToolSettingsHolder(ID));
			}
			// This replaces the whole settings dictionary for the id; nothing is merged.
			_Settings[ID]=(System.Collections.IDictionary)Value;
			// A holder saves what it was loaded with, so it takes the new settings too.
			if (this.GetTool(ID) is ToolSettingsHolder)
				this.GetTool(ID).Load(Value);
		}
		
		/// <summary>
		/// find a tool by its guid id
		/// </summary>
		/// <param name="ID"></param>
		/// <returns></returns>
		private ICVDecisionTool GetTool(Guid ID)
		{
			foreach (ICVDecisionTool tool in _Tools)
			{
				if (tool.CLSID.Equals(ID))
				{
					return tool;
				}
			}
			return null;
		}

		
		/// <summary>
		/// we sometimes get the same tool two different ways, and don't want
		/// it twice in our list of tools so remember to check for an existing tool
		/// with the same id when trying to add a new one.
		/// </summary>
		/// <param name="Tool"></param>

		public void Add(ICVDecisionTool Tool)
		{
			// Adding a tool whose CLSID is already listed does nothing, so the first one added
			// wins.
			if (this.GetTool(Tool.CLSID)==null)
			{
				_Tools.Add(Tool);
			}
		}
		/// <summary>
		/// Load the tools with their saved settings
		/// </summary>
		public void Initialize()
		{
			System.Collections.IDictionary settings=null;
			// Tools are started before their settings are loaded, so Load sees a tool that is
			// already active or not.
			StartTools();

			foreach (ICVDecisionTool tool in _Tools)
			{
				settings=GetToolSettings(tool.CLSID);
				if (settings!=null)
				{
					tool.Load(settings);
				}
				else
				{
					// A tool with no saved settings gets an empty table, so Load never receives
					// null.
					tool.Load(new Hashtable());
				}
			}
		}

		/// <summary>
		/// dispose our tools
		/// </summary>
		public void Dispose()
		{
            foreach (ICVDecisionTool tool in this._Tools)
            {
                // Each shutdown is isolated so one failing tool does not keep the rest from
                // shutting down.
                try
                {
                    tool.Shutdown();   
                }
                catch (Exception)
                {
                }
			}
			_Analysis=null;
			_Tools.Clear();
			_Settings.Clear();
		}

		
		private int IndexOf(Object Key)
		{
			int idx=0;
			
			// String keys are lowered once here and compared to lowered tool names, making the
			// lookup case-insensitive.
			if (Key is string)
			{
				Key=Convert.ToString(Key).ToLower();
			}

			foreach (ICVDecisionTool tool in _Tools)
			{
				if (Key is string)
				{
					if ((tool.Name.ToLower())==(Convert.ToString(Key)))
					{
						return idx;
					}
				}
				else
				{
					if (Key is Guid)
					{
						if (tool.CLSID.Equals(Key))
						{
							return idx;
						}
					}
				}
				idx++;
				
			}
			return -1;
		}

		#region ICollection implementation
		public void CopyTo(System.Array array, int index)
		{
			_Tools.CopyTo(array,index);
		}
		public  int Count
		{
			get
			{
				return _Tools.Count;
			}
		}
		public bool IsSynchronized
		{
			get
			{
				return _Tools.IsSynchronized;
			}
		}
		public object SyncRoot
		{
			get
			{
				return _Tools.SyncRoot;
			}
		}
		#endregion

		#region IEnumerable implementation
		public System.Collections.IEnumerator GetEnumerator()
		{
			System.Collections.IEnumerator enm=null;
			enm = _Tools.GetEnumerator();
			return enm;
		}
		#endregion

		/// <summary>
		/// held for settings saved but where the tool wasn't in the environment
		/// when settings reloaded - maintains settings since tool gets removed from database
		/// when inactive
		/// </summary>
		private class ToolSettingsHolder : ICVDecisionTool
		{	
			private Guid _ID;
			private System.Collections.Hashtable _Settings=new System.Collections.Hashtable();
			
			public ToolSettingsHolder(Guid ID)
			{
				_ID=ID;
			}
			
			public Guid CLSID
			{
				get
				{
					return _ID;
				}
			}
			
			public bool Load(System.Collections.IDictionary settings)
			{
				object v=null;
				// Entries are merged into the existing table, so keys absent from a later load
				// keep their earlier values.
				foreach (var k in settings.Keys)
				{
					v=settings[k];
					_Settings[k]=v;
				}
				return true;
			}

			public string Name
			{
				get
				{
					return "Missing Tool Settings Holder";
				}
			}
			
			public void Save(System.Collections.IDictionary settings)
			{
				object v=null;
				foreach (var k in _Settings.Keys)
				{
					v=_Settings[k];
					settings[k]=v;
				}
			}

			public void Shutdown()
			{
			}

			public bool Start(ICVAnalysis analysis, Int64 SecretNumber)
			{
				return false;
			}

			public bool Start(ICVAnalysis analysis, bool moduleEnabled)
			{
				return false;
			}

			public string CommandID
			{
				get
				{
					return "";
				}
			}

			public bool VerifySecretNumber(Int64 iSecret)
			{
				return true;
			}

			public bool RequiresLicense
			{
				get
				{
					return false;
				}
			}

			public int LicenseModule
			{
				get
				{
					return 0;
				}
			}

			public ecv_DecisionToolStatus Status
			{
				get
				{
					return ecv_DecisionToolStatus.Disabled;
				}
			}

            public string CommandCategory
            {
                get
                {
                    return null;
                }
            }

			public bool LoadFromTemplate(ICVAnalysis templateAnalysis)
			{
				return false;
			}
		}
	}
}
