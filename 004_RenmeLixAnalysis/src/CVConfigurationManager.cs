using System;
using System.Collections;
using System.IO;
using System.Text;
using System.Xml;
using System.Xml.Serialization;

using RenmeLix.Utility;

using ESRI.ArcGIS.Framework;
using ESRI.ArcGIS.esriSystem;

using Microsoft.Win32;

namespace RenmeLix.Analysis
{
    /// <summary>
    /// Static helpers that register the COM component category, find the settings implementations
    /// registered in it, and load or save them as one XML file.
    /// </summary>
    public class CVConfigurationManager
    {
        /// <summary>
        /// The COM component category under which the configuration implementations are registered.
        /// The same value is used when registering them and when finding them.
        /// </summary>
        protected const string CATEGORY_ID = "{222F7B15-F7D9-4998-A0A4-D1B4AB3632CF}";

        /// <summary>
        /// This is a utility class for managing RenmeLix configuration settings.
        /// </summary>
        protected CVConfigurationManager() { }

        #region Methods which implement COM registration

        /// <summary>
        /// Create the Configure Tools component category.
        /// </summary>
        public static void MakeConfigCategory()
        {
            // Registry failures, such as missing rights, are ignored here, so the category may not
            // exist afterwards.
            try
            {
                RegistryKey RegKey = Registry.ClassesRoot.OpenSubKey(@"Component Categories", true);
                //create a new subkey for our component category and open it in write mode
                RegistryKey SubKey = RegKey.CreateSubKey(CategoryID);
                SubKey.SetValue("409", "RenmeLix Configuration Tools");
                SubKey.Close();

                RegKey.Close();

            }
            catch (Exception) { }
        }

        /// <summary>
        /// Register the component in the specified category.
        /// </summary>
        /// <param name="regKey">The registry key.</param>
        public static void Register(String regKey)
        {
            String keyAdd;
            //remove leading HKEY_LOCAL_MACHINE from the path 
            keyAdd = regKey.Substring("HKEY_LOCAL_MACHINE".Length);
            keyAdd += "\\Implemented Categories\\" + CATEGORY_ID;

            try
            {
                Microsoft.Win32.Registry.ClassesRoot.CreateSubKey(keyAdd).Close();
            }
            catch (System.Security.SecurityException ex)
            {
                // Only a permissions failure is reported to the caller. Any other error is
                // ignored.
                throw new Exception("You do not have the required permissions to register the class.", ex);
            }
            catch (UnauthorizedAccessException ex)
            {
                throw new Exception("You do not have the required permissions to register the class.", ex);
            }
            catch (Exception) { }
        }

        /// <summary>
        /// Unregister the component from the specified category.
        /// </summary>
        /// <param name="regKey">The registry key.</param>
        public static void Unregister(String regKey)
        {
            String keyAdd;
            //remove leading HKEY_LOCAL_MACHINE from the path 
            keyAdd = regKey.Substring("HKEY_LOCAL_MACHINE\\".Length - 1);
            keyAdd += "\\Implemented Categories\\" + CATEGORY_ID;

            try
            {
                Microsoft.Win32.Registry.ClassesRoot.DeleteSubKeyTree(keyAdd);
            }
            catch (System.Security.SecurityException ex)
            {
                throw new Exception("You do not have the required permissions to unregister the class.", ex);
            }
            catch (Exception) { }
        }

        /// <summary>
        /// The registered configuration category ID.
        /// </summary>
        public static string CategoryID
        {
            get { return CATEGORY_ID; }
        }

        /// <summary>
        /// Method to return all registered implementations that implement the 
        /// CVConfigurationSettings interface.
        /// </summary>
        /// <returns>A new ICollection containing the available configurations.</returns>
        public static ICollection GetAllRegisteredConfigurations()
        {
            ArrayList confList = new ArrayList();
            ICategoryFactory factoryObj = null;
            UID extID = null;
            object extObj = null;
            CVConfigurationSettings cs = null;
            try
            {
                extID = new UIDClass();
                extID.Value = CATEGORY_ID; // COM component category for configuration implementations
                factoryObj = new ESRI.ArcGIS.esriSystem.CategoryFactoryClass();
                factoryObj.CategoryID = extID;
                // CreateNext returns null once every registered class has been created. Objects
                // that are not CVConfigurationSettings are skipped.
                extObj = factoryObj.CreateNext();
                while (extObj != null)
                {
                    cs = extObj as CVConfigurationSettings;
                    if (cs != null)
                    {
                        confList.Add(cs);
                    }
                    extObj = factoryObj.CreateNext();
                }
            }
            catch (System.Exception) { }
            return confList;
        }

        /// <summary>
        /// One entry per concrete type. XmlSerializer needs these types to read and write the
        /// subclasses through the abstract base.
        /// </summary>
        private static Type[] GetConfigurationTypes()
        {
            ArrayList list = new ArrayList(GetAllRegisteredConfigurations());
            ArrayList types = new ArrayList();
            foreach (CVConfigurationSettings config in list)
            {
                if (!types.Contains(config.GetType()))
                    types.Add(config.GetType());
            }
            return (Type[])types.ToArray(typeof(Type));
        }

        /// <summary>
        /// Create the initial configuration settings collection. This will 
        /// be used if the RenmeLix.config file does not exist, or there 
        /// was a problem deserializing it.
        /// </summary>
        /// <returns>A collection of config settings.</returns>
        public static ICVConfigCollection CreateInitialConfigSettingsCollection(ICVApplication cvApp)
        {
            ICVConfigCollection confCol = new CVConfigSettingsCollection(cvApp);
            try
            {
                // Iterate over the registered config types
                foreach (Type t in GetConfigurationTypes())
                {
                    // Each type must have a public parameterless constructor. Otherwise the call
                    // throws and the catch below ends the loop early.
                    CVConfigurationSettings cvs = CreateInitialConfigSettings(t);
                    cvs.Application = cvApp;
                    confCol.Add(cvs);
                }
                // Cleared after the loop, so that the adds made while building do not leave the
                // collection marked as changed.
                confCol.ItemModified = false;
            }
            catch { }
            return confCol;
        }

        /// <summary>
        /// Create the initial configuration settings.
        /// </summary>
        /// <returns>A config settings object.</returns>
        public static CVConfigurationSettings CreateInitialConfigSettings(Type configType)
        {
            return Activator.CreateInstance(configType) as CVConfigurationSettings;
        }

        /// <summary>
        /// Read an xml file and return the contents as a string
        /// </summary>
        /// <param name="xmlFileName"></param>
        /// <returns></returns>
        private static string ReadXML(string xmlFileName)
        {      
            StreamReader reader = null;
            string xmlStr = string.Empty;
            try
            {
                // A missing file, or a failed read, gives an empty string, which the caller treats
                // the same as an empty file.
                if (File.Exists(xmlFileName))
                {
                    reader = new StreamReader(xmlFileName);
                    xmlStr = reader.ReadToEnd();
                    reader.Close();
                    reader = null;
                }
            }
            catch
            {
                xmlStr = string.Empty;
            }
            finally
            {
                if (reader != null)
                    reader.Close();
            }
            return xmlStr;

        }

        /// <summary>
        /// Deserialize configuration xml file into a CVConfigSettingsList,
        /// which is necessary to make an ICVConfigCollection.
        /// </summary>
        /// <param name="xmlPath">The path to a configuration file.</param>
        /// <returns>A collection of config settings.</returns>
        /// <example>
        /// IWorkspace wksp_0 = (IWorkspace)_theApp.AnalysisFolderProperties.Workspace;
        /// IWorkspaceFactory workspaceFactory = (wksp_0 as IDataset).Workspace.WorkspaceFactory;
        /// string strPath = workspaceFactory.GetFolderName(wksp_0 as IDataset) + @"\";
        /// ICVConfigCollection CVConfigSettings = RenmeLix.Analysis.CVConfigurationManager.DeserializeConfigXML(cvApp, strPath);
        /// </example>
        public static ICVConfigCollection DeserializeConfigXML(ICVApplication cvApp, string xmlPath)
        {
            ICVConfigCollection confCol = null;
            CVConfigSettingsList confList = null;
						System.Xml.XmlTextReader reader = null;
            try
            {
                string xmlFileName = CVResourceLoader.LoadString("str_configxmlfilename");
                string xmlStr = CVConfigurationManager.ReadXML(Path.Combine(xmlPath, xmlFileName));
                // Returns null, not an empty collection, for a missing or empty file. Callers can
                // then fall back to CreateInitialConfigSettingsCollection.
                if (string.IsNullOrEmpty(xmlStr))
                {
                    // file is empty, return null
                    return null;
                }
    
                using (MemoryStream stream = new MemoryStream(Encoding.UTF8.GetBytes(xmlStr)))
                {
								    XmlSerializer sx = new XmlSerializer(typeof(CVConfigSettingsList), CVConfigurationManager.GetConfigurationTypes());
								    // Create an XmlTextReader for reading and to use it in Serializating
								    reader = new System.Xml.XmlTextReader(stream);
								    // With no resolver, external DTDs and entities in the file are
								    // not fetched.
								    reader.XmlResolver = null;
								    confList = sx.Deserialize(reader) as CVConfigSettingsList;
								    reader.Close();
								    reader = null;
                }
                if (confList != null && confList.ConfigurationSettingsArray != null)
                {
                    confCol = new CVConfigSettingsCollection(cvApp);
                    confCol.ItemModified = false;
                    foreach (CVConfigurationSettings config in confList.ConfigurationSettingsArray)
                    {
                        // Removes keys the current implementation no longer defines and adds new
                        // ones as "", so a file saved with a different key set still loads.
                        config.ValidatePropertyKeys(true);
                        config.Application = cvApp;
                        confCol.Add(config);
                    }
                    confCol.ItemModified = false;
                }
            }
            catch (System.Exception)
            {
							if (reader != null)
								reader.Close();
							return null;
            }
            return confCol;
        }

        /// <summary>
        /// Serializes an object to file in Xml format.
        /// </summary>
        /// <param name="value">The object to serialize.</param>
        /// <param name="xmlPath">The path to place the file</param>
        /// <returns>True if successful.</returns>
        /// <example>
        /// IWorkspace wksp_0 = (IWorkspace)_theApp.AnalysisFolderProperties.Workspace;
        /// IWorkspaceFactory workspaceFactory = (wksp_0 as IDataset).Workspace.WorkspaceFactory;
        /// string strPath = workspaceFactory.GetFolderName(wksp_0 as IDataset) + @"\";
        /// ICVConfigCollection CVConfigSettings = _theApp.AnalysisFolderProperties.ConfigSettings;
        /// // SERIALIZATION
        /// RenmeLix.Analysis.CVConfigurationManager.SerializeToXml(CVConfigSettings, strPath);
        /// </example>
        public static bool SerializeToXml(object value, string xmlPath)
        {
            TextWriter writer = null;
            if (value == null)
                return false;
            try
            {
                string xmlFileName = CVResourceLoader.LoadString("str_configxmlfilename");
                // Overwrites any existing file. If serialization fails part way, the file can be
                // left incomplete.
                writer = new StreamWriter(Path.Combine(xmlPath, xmlFileName));
                XmlSerializer xs = new XmlSerializer(value.GetType(), CVConfigurationManager.GetConfigurationTypes());
                xs.Serialize(writer, value);
                writer.Close();
                return true;
            }
            catch (System.Exception)
            {
                if (writer != null)
                    writer.Close();
                return false;
            }
        }
        #endregion
    }

    public class ConfigComparer : IComparer
    {
        #region IComparer Members
        public int Compare(object x, object y)
        {
            CVConfigurationSettings xs = x as CVConfigurationSettings;
            CVConfigurationSettings ys = y as CVConfigurationSettings;
            if (xs==null || ys==null)
                return x.ToString().CompareTo(y.ToString());
            // Ordinal comparison under the current culture. A null HostName on xs throws.
            return xs.HostName.CompareTo(ys.HostName);
        }
        #endregion
    }
}
