/*
 * Opens a geodatabase workspace from a workspace name and wraps it so callers can open, count,
 * verify, create, update and clear a fixed set of tables, feature classes and coded or range
 * domains. Those items are described by an embedded XML schema resource, which the nested
 * SchemaReader parses each time one is constructed. The public schema methods walk its domain and
 * objectClass nodes and hand each node to private Create, Delete, Verify and Update helpers that
 * compare it with, or build it in, the workspace. The only shared state is the opened feature
 * workspace, which every member casts to other workspace interfaces; Dispose or the finalizer
 * releases it and sets it to null. Creation handles domains before classes because new fields look
 * up their domain by name, and the edit-session members simply forward to the wrapped workspace.
 */
using System;
using System.Windows.Forms;
using System.Xml;
using System.Data;
using System.IO;
using System.Reflection;
using System.Collections;

using ESRI.ArcGIS.esriSystem;
using ESRI.ArcGIS.Framework;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Geometry;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.CatalogUI;
using ESRI.ArcGIS.SystemUI;
using ESRI.ArcGIS.Catalog;

using RenmeLix.Utility;

namespace RenmeLix.BuildOut
{
	/// <summary>
	/// Manages and provides access to a BuildOut geodatabase/schema.
	/// </summary>
	public class BuildOutWorkspace : System.IDisposable, IWorkspaceEdit
	{

		#region Framework
		//*********************************
		//* Instance Vars
		//*********************************
		private IFeatureWorkspace _FWksp = null;
		/// <summary>
		/// Guards Dispose(bool) so the COM release runs at most once, whether Dispose is called
		/// explicitly or the finalizer runs later.
		/// </summary>
		private bool _bDisposed = false;

		//*********************************
		//* Constructor
		//*********************************
		public BuildOutWorkspace(IWorkspaceName aWkspName)
		{
			// Verify and open target geodatabase
			try
			{
				// Both the cast to IName and the Open call sit inside the try. Any
				// SystemException, such as a name of the wrong type or a database that cannot be
				// opened, becomes InvalidWorkspaceNameException, so no wrapper is ever built
				// without an open workspace.
				IName pName = (IName) aWkspName;
				_FWksp = (IFeatureWorkspace) pName.Open();
			}
			catch (System.SystemException)
			{
				throw new InvalidWorkspaceNameException();
			}
		}

		//*********************************
		//* Dispose
		//*********************************
		public void Dispose()
		{
			Dispose(true);
			// Once the workspace has been released explicitly, this stops the finalizer from
			// running Dispose(false) a second time.
			GC.SuppressFinalize(this);
		}

		/// <summary>
		/// The explicit path and the finalizer path do the same work, because bDisposing is never
		/// read. Any error from ReleaseComObject is swallowed, and the field is nulled in the
		/// finally block either way.
		/// </summary>
		private void Dispose(bool bDisposing)
		{
			if (!_bDisposed)
			{
				if (_FWksp != null)
					try
					{
						System.Runtime.InteropServices.Marshal.ReleaseComObject(_FWksp);
					}
					catch (System.Exception)
					{
					}
					finally
					{
						_FWksp = null;
					}
				_bDisposed = true;
			}
		}

		//*********************************
		//* Destructor
		//*********************************
		~BuildOutWorkspace()
		{
			Dispose(false);
		}

		//*********************************
		//* SpatialReference
		//*********************************
		public ISpatialReference SpatialReference
		{
			get
			{
				IGeoDataset gds = null;
				try
				{
					// The spatial reference is read from the buildable-area feature class. The
					// result is null when that class is missing, when it cannot be cast to
					// IGeoDataset, or when any error occurs. The opened dataset is released in
					// finally on every path, including the successful return.
					gds = (IGeoDataset) OpenObjectClass(cvboObjectClasses.CLASS_BUILDABLEAREA);
					if (gds != null)
						return gds.SpatialReference;
				}
				catch (System.Exception)
				{
				}
					
				finally
				{
					if (gds != null)
						System.Runtime.InteropServices.Marshal.ReleaseComObject(gds);
				}
				return null;
			}
		}
		#endregion

		#region Simple interface to the workspace's schema
		/// <summary>
		/// Each member is turned into a fixed workspace domain name by OpenDomain; this enum is not
		/// used anywhere else in this class.
		/// </summary>
		public enum cvboDomains
		{
			DOMAIN_LINEAR_UNITS,
			DOMAIN_AREA_UNITS,
			DOMAIN_DENSITY_TYPES,
			DOMAIN_PERCENT,
			DOMAIN_SPATIAL_LAYOUT_PATTERNS,
			DOMAIN_BUILDING_USE_TYPES
		}

		/// <summary>
		/// GetTableName maps each member to one of the table-name constants at the end of the
		/// class. OpenObjectClass opens the first two members as feature classes and the rest as
		/// plain tables.
		/// </summary>
		public enum cvboObjectClasses
		{
			// Spatial
			CLASS_BUILDABLEAREA,
			CLASS_BUILDINGS,
			
			// Aspatial
			CLASS_LANDUSES,
			CLASS_MIXEDUSEBUILDINGS,
			CLASS_DDDMODELS,
			CLASS_BUILDINGFOOTPRINTS
		}

		/// <summary>
		/// These members become column names only through FieldName, and only for the class and
		/// field pairs that method lists.
		/// </summary>
		public enum cvboFields
		{
			FIELD_DWELLINGUNITS,
			FIELD_FLOORAREA,
			FIELD_PARENTID,
			FIELD_USECODE,
			FIELD_BLDGS,
			FIELD_EXISTINGDWELLINGUNITS,
			FIELD_EXISTINGFLOORAREA,
			FIELD_EXISTINGBLDGS,
			FIELD_SPATIALDWELLINGUNITS,
			FIELD_SPATIALFLOORAREA,
			FIELD_SPATIALBLDGS,
			FIELD_FLOORAREADIFF,
			FIELD_DWELLINGUNITSDIFF,
			FIELD_BLDGSDIFF,
			FIELD_BLDGUSE,
			FIELD_FOOTPRINTAREA,
			FIELD_FLOORS,
			FIELD_MODELNAME
		}

		/// <summary>
		/// A two-level switch, first on the class and then on the field. Any pair that is not
		/// listed returns null. For example, CLASS_BUILDINGS with FIELD_PARENTID hits an empty
		/// case, and CLASS_LANDUSES is not listed at all, so both give null. The same field can map
		/// differently by class: FIELD_FLOORAREA is NUMERIC_FLOOR_AREA on the buildable area but
		/// FLOOR_AREA on buildings. Callers must handle a null result.
		/// </summary>
		public static string FieldName(cvboObjectClasses eClass,
										cvboFields eField)
		{
			string sName = null;
			switch (eClass)
			{
				case cvboObjectClasses.CLASS_BUILDABLEAREA:
				{
					switch (eField)
					{
						case cvboFields.FIELD_USECODE:
							sName = "USE_CODE";
							break;
						case cvboFields.FIELD_FLOORAREA:
							sName = "NUMERIC_FLOOR_AREA";
							break;
						case cvboFields.FIELD_DWELLINGUNITS:
							sName = "NUMERIC_DWELLING_UNITS";
							break;
						case cvboFields.FIELD_PARENTID:
							sName = "PARENT_OBJECTID";
							break;
						case cvboFields.FIELD_BLDGS:
							sName = "NUMERIC_BUILDINGS";
							break;
						case cvboFields.FIELD_EXISTINGBLDGS:
							sName = "EXISTING_BUILDINGS";
							break;
						case cvboFields.FIELD_EXISTINGDWELLINGUNITS:
							sName = "EXISTING_DWELLING_UNITS";
							break;
						case cvboFields.FIELD_EXISTINGFLOORAREA:
							sName = "EXISTING_FLOOR_AREA";
							break;
						case cvboFields.FIELD_SPATIALBLDGS:
							sName = "SPATIAL_BUILDINGS";
							break;
						case cvboFields.FIELD_SPATIALDWELLINGUNITS:
							sName = "SPATIAL_DWELLING_UNITS";
							break;
						case cvboFields.FIELD_SPATIALFLOORAREA:
							sName = "SPATIAL_FLOOR_AREA";
							break;
						case cvboFields.FIELD_DWELLINGUNITSDIFF:
							sName = "DWELLING_UNITS_DIFFERENCE";
							break;
						case cvboFields.FIELD_FLOORAREADIFF:
							sName = "FLOOR_AREA_DIFFERENCE";
							break;
						case cvboFields.FIELD_BLDGSDIFF:
							sName = "BUILDINGS_DIFFERENCE";
							break;
					}
					break;
				}
					
				case cvboObjectClasses.CLASS_BUILDINGS:
				{
					switch (eField)
					{
						case cvboFields.FIELD_PARENTID:
							break;
						case cvboFields.FIELD_USECODE:
							sName = "USE_CODE";
							break;
						case cvboFields.FIELD_BLDGUSE:
							sName = "BUILDING_USE_CODE";
							break;
						case cvboFields.FIELD_FLOORAREA:
							sName = "FLOOR_AREA";
							break;
						case cvboFields.FIELD_DWELLINGUNITS:
							sName = "DWELLING_UNITS";
							break;
						case cvboFields.FIELD_FLOORS:
							sName = "FLOORS";
							break;
						case cvboFields.FIELD_FOOTPRINTAREA:
							sName = "FOOTPRINT_AREA";
							break;
						case cvboFields.FIELD_MODELNAME:
							sName = "MODEL_NAME";
							break;
					}					
					break;
				}
					
				case cvboObjectClasses.CLASS_MIXEDUSEBUILDINGS:
				{
					break;
				}

      case cvboObjectClasses.CLASS_BUILDINGFOOTPRINTS:
        {
          break;
        }

			}
			return sName;
		}

    /// <summary>
    /// Returns a collection of FieldMap objects for the specified object class.
    /// </summary>
		public static ICollection FieldMaps(cvboObjectClasses eClass)
		{
			// Parses a fresh copy of the schema, finds the class's objectClass node and converts
			// each of its field nodes to a FieldMap in schema order. Only the buildable-area and
			// buildings classes resolve to a node. For the other classes, GetObjectClass either
			// throws NotSupportedException or finds nothing, and the call ends in an exception.
			ArrayList aMaps = new ArrayList();
			SchemaReader xSchema = new SchemaReader();
			foreach (XmlNode xField in xSchema.GetFields(eClass))
			{
				aMaps.Add(SchemaReader.XMLtoFieldMap(xField));
			}
			return aMaps;
		}

		#endregion

		#region Opening
		// Get the dataset table name for the requested object class
		// This is reqired since feature class and table names can be 
		// different since 8.1...
		public string GetTableName(cvboObjectClasses table)
		{
			// Returns null for an enum value outside the declared members, for example an integer
			// cast to the enum.
			string sTable=null;
			switch(table)
			{
				case cvboObjectClasses.CLASS_BUILDABLEAREA:
					sTable = TABLE_BUILDABLEAREA;
					break;

				case cvboObjectClasses.CLASS_BUILDINGFOOTPRINTS:
					sTable = TABLE_BUILDINGFOOTPRINTS;
					break;

				case cvboObjectClasses.CLASS_BUILDINGS:
					sTable = TABLE_BUILDINGS;
					break;

				case cvboObjectClasses.CLASS_DDDMODELS:
					sTable = TABLE_DDDMODELS;
					break;

				case cvboObjectClasses.CLASS_LANDUSES:
					sTable = TABLE_LANDUSES;
					break;

				case cvboObjectClasses.CLASS_MIXEDUSEBUILDINGS:
					sTable = TABLE_MIXEDUSEBUILDINGS;
					break;
			}
			
			return sTable;
		}

		/// <summary>
		/// Spatial classes are opened with OpenFeatureClass and the rest with OpenTable cast to
		/// IObjectClass. Every exception is swallowed, so a null result covers a missing table, a
		/// failed cast and an unknown enum value alike. The caller owns the returned COM object and
		/// releases it, as SpatialReference and ObjectCount do.
		/// </summary>
		public IObjectClass OpenObjectClass(cvboObjectClasses eClass)
		{
			string sTable = null;
			IObjectClass aObjClass = null;
			try
			{
				switch (eClass)
				{
					case cvboObjectClasses.CLASS_BUILDABLEAREA:
						sTable = TABLE_BUILDABLEAREA;
						aObjClass = _FWksp.OpenFeatureClass(sTable);
						break;

					case cvboObjectClasses.CLASS_BUILDINGS:
						sTable = TABLE_BUILDINGS;
						aObjClass = _FWksp.OpenFeatureClass(sTable);
						break;

					case cvboObjectClasses.CLASS_LANDUSES:
						sTable = TABLE_LANDUSES;
						aObjClass = (IObjectClass)_FWksp.OpenTable(sTable);
						break;

					case cvboObjectClasses.CLASS_MIXEDUSEBUILDINGS:
						sTable = TABLE_MIXEDUSEBUILDINGS;
						aObjClass = (IObjectClass)_FWksp.OpenTable(sTable);
						break;

					case cvboObjectClasses.CLASS_DDDMODELS:
						sTable = TABLE_DDDMODELS;
						aObjClass = (IObjectClass)_FWksp.OpenTable(sTable);
						break;

					case cvboObjectClasses.CLASS_BUILDINGFOOTPRINTS:
						sTable = TABLE_BUILDINGFOOTPRINTS;
						aObjClass = (IObjectClass)_FWksp.OpenTable(sTable);
						break;
				}
			}
			catch (System.Exception)
			{
			}
			return aObjClass;
		}

		/// <summary>
		/// The result starts as true, and only the schema node whose table attribute equals this
		/// class's table name can change it. If that name does not exist in the workspace for the
		/// node's dataset type, the result is false. With verifyFields set, it is the outcome of
		/// the non-patching node comparison instead. If no schema node matches, the result stays
		/// true. Any exception, such as a node that lacks a table attribute, gives false.
		/// </summary>
		public bool VerifyObjectClass(cvboObjectClasses cls, bool verifyFields) 
		{
			bool bClassMatch = true;
			SchemaReader xSchema = new SchemaReader();

			try 
			{
				// Get this class table name from its enumeration type
				string sTable = GetTableName(cls);
				
				// Get the table's spec from the schema file
				System.Xml.XmlNodeList xmlClasses = xSchema.ObjectClasses;
				// A placeholder only; every iteration replaces it with the node's dataset type
				// before NameExists uses it.
				esriDatasetType eClassType = 0;
				IObjectClass pOC = null;
			
				// Use workspace tables to check for existence
				IWorkspace2 pWksp2 = (IWorkspace2)_FWksp;                
                foreach (XmlNode xClass in xmlClasses)
				{
					eClassType = GetDatasetType(xClass);
					# region Check Class
					if (xClass.Attributes["table"].Value == sTable)
					{
						// The existence test needs both the dataset type and the name, so a table
						// and a feature class sharing one name are told apart by the schema's
						// type.
						if (pWksp2.NameExists[eClassType, sTable])
						{
							if (verifyFields)
							{
								//Verify against the existing class
								try
								{
									// OpenTable is used even for feature classes. The private
									// overload then uses an IFeatureClass test to confirm that a
									// schema feature class really is one. The object is released
									// in finally whether verification succeeded or threw.
									pOC = (IObjectClass)_FWksp.OpenTable(sTable);
									if (VerifyObjectClass(xClass, pOC, false))									
										bClassMatch = true;
									else
										bClassMatch = false;																			
								}
								catch (System.Exception)
								{
									//Broken...
									bClassMatch = false;
								}
								finally
								{
									// Clean up
									if (pOC != null)
									{
										System.Runtime.InteropServices.Marshal.ReleaseComObject(pOC);
										pOC = null;
									}
								}
							}
							else
								bClassMatch =true;
						}
						else
							bClassMatch = false;
					}
					#endregion


				}
			}
            catch (System.Exception)
            {
				bClassMatch = false;
			}
			return bClassMatch;
		}
        
		#endregion

		#region Schema
		/// <summary>
		/// Inspects the properties of the target geodatabase and determines
		/// the status of the geodatabase's BuildOut schema.
		/// </summary>
		/// <param name="sStatus">Gets a human-readable description of the schema status</param>
		/// <param name="bCheckAll">When false getSchemaStatus return after the first problem with
		/// the schema is found.  Returning status information faster.  When sStatus is not 
		/// important or if status information comes from another source.</param>
		/// <returns>treu if the existing schema matches the BuildOut schema, otherwise false</returns>
		public bool GetSchemaStatus(ref string sStatus, bool bCheckAll)
		{
			// Works in two passes, domains then object classes, and adds one status line per
			// schema item, such as a line reading "    X...missing" or "    X...ok". The first
			// assignment replaces any text the caller passed in. aBool only ever changes from true
			// to false. With bCheckAll false, the pass stops at the first failing item, and a
			// domain failure skips the class pass entirely.
			bool aBool = true;
			SchemaReader xSchema = new SchemaReader();

			try 
			{
				// Compare the existing domains to a known schema
				System.Xml.XmlNodeList xmlDomains = xSchema.Domains;
				sStatus = "Domains:" + Environment.NewLine;
				string sDomainName = null;
				IWorkspaceDomains pWkspDomains = (IWorkspaceDomains)_FWksp;
				IDomain aDomain = null;

				foreach (XmlNode xmlDomain in xmlDomains)
				{
					#region Check Domain
					// Compare the existing domain
					sDomainName = xmlDomain.Attributes["name"].Value;								
					sStatus += "    " + sDomainName + "...";
					// A null return from the workspace lookup is reported as missing rather than
					// raising an error.
					aDomain = pWkspDomains.get_DomainByName(sDomainName);
					if (aDomain == null)
					{
						sStatus += "missing" + Environment.NewLine;
						aBool = false;
					}
					else 
					{						
						// bPatch is false, so a status check never adds codes to an existing
						// domain.
						if (VerifyDomain(xmlDomain, aDomain, false))
							sStatus += "ok" + Environment.NewLine;
						else
						{
							sStatus += "present with invalid schema" + Environment.NewLine;
							aBool = false;
						}
					}
					#endregion

					// Stop on domain problem
					if (!aBool && !bCheckAll)
						break;
				}
			}
			catch (System.Exception)
			{
				// aBool may not have been set if exception arose in 
				// the previous try/catch blocks, so set it to false,
				// but don't return, it might not represent failure
				// (ie: this is an after the fact bool).
				aBool = false;
			}

			// Domains processing complete, stop processing if needed
			if (!aBool && !bCheckAll)
				return aBool;


			// A separate try block, so a failure in the domain pass does not stop the class pass
			// when bCheckAll is true.
			try
			{
				// Compare the existing object clases to a known schema
				sStatus += "Object Classes:" + Environment.NewLine;
				System.Xml.XmlNodeList xmlClasses = xSchema.ObjectClasses;
				String sClassName = null;
				esriDatasetType eClassType = 0;
				IObjectClass pOC = null;
			
				// Use workspace tables to check for existence
				IWorkspace2 pWksp2 = (IWorkspace2)_FWksp;
				foreach (XmlNode xClass in xmlClasses)
				{
					#region Check Class
					// Get this class dataset name and existence from their workspace.
					// This is different for 8.0 and 8.1...
					sClassName = xClass.Attributes["table"].Value;
					sStatus += "    " + sClassName + "...";        
                    // The dataset type comes from the schema node, so the existence test looks for
                    // the kind of dataset the schema expects.
                    eClassType = GetDatasetType(xClass);
					if (pWksp2.NameExists[eClassType, sClassName])
					{
						// Compare existing class
						try
						{
							// If opening or verifying throws, aBool becomes false but no outcome
							// word is added, so that status line ends at its dots.
							pOC = (IObjectClass)_FWksp.OpenTable(sClassName);
							if (VerifyObjectClass(xClass, pOC, false))
								sStatus += "ok" + Environment.NewLine;
							else
							{
								sStatus += "present with invalid schema" + Environment.NewLine;
								aBool = false;
							}
						}
						catch (System.Exception)
						{
							//Broken...
							aBool = false;
						}
						finally
						{
							// Clean up
							if (pOC != null)
							{
								System.Runtime.InteropServices.Marshal.ReleaseComObject(pOC);
								pOC = null;
							}
						}
					}
					else
					{
						// class doesn't exist
						sStatus += "missing" + Environment.NewLine;
						aBool = false;
					}
					#endregion

					// Stop on class problem
					if (!aBool && !bCheckAll)
						break;
				}
			}
			catch (System.Exception)
			{
				// aBool may not have been set if exception arose in 
				// the previous try/catch blocks, so set it to false,
				// but don't return, it might not represent failure
				// (ie: this is an after the fact bool).
				aBool = false;
			}
			return aBool;
		}

		/// <summary>
		/// First notes whether any schema class or domain already exists. It then creates every
		/// domain, then every class, choosing feature-class or table creation by the node's dataset
		/// type; any other dataset type is skipped. Domains come first because field setup looks up
		/// each field's domain by name. Items that already exist are verified with patching instead
		/// of being created. On any failure the user sees a Critical error and the method returns
		/// false.
		/// </summary>
		public bool CreateSchema(ISpatialReference aSpatRef)
		{
			bool aBool = true;
			// Starts as true so that, if the pre-existence scan itself throws, the catch does not
			// clear anything.
			bool bExisted = true;
			try
			{	
				SchemaReader xSchema = new SchemaReader();

				// Note whether any schema class or domain is already present
				bool bFound = false;
				IWorkspace2 pWkspEx = (IWorkspace2)_FWksp;
				foreach (XmlNode xClass in xSchema.ObjectClasses)
				{
					// A single existing class or domain is enough to set the flag; the loop still
					// scans every node.
					if (pWkspEx.NameExists[GetDatasetType(xClass), xClass.Attributes["table"].Value])
						bFound = true;
				}
				foreach (XmlNode xmlDomain in xSchema.Domains)
				{
					if (((IWorkspaceDomains)_FWksp).get_DomainByName(xmlDomain.Attributes["name"].Value) != null)
						bFound = true;
				}
				bExisted = bFound;

				// Create the domains
				foreach (XmlNode xmlDomain in xSchema.Domains)
				{
					// CreateDomain throws on its own errors, so false here means an existing
					// domain failed verification.
					if (!CreateDomain(xmlDomain))
					{
						// Domain creation failed						
						throw new System.Exception("Domain creation failed");
					}
				}

				// Create the object classes
				foreach (XmlNode xClass in xSchema.ObjectClasses)
				{
                    // aSpatRef is used only by the feature-class branch; tables ignore it.
                    esriDatasetType datasetType = GetDatasetType(xClass);                    
                    switch (datasetType)
                    {
						case esriDatasetType.esriDTFeatureClass:
							{
								if (!CreateFeatureClass(xClass, aSpatRef))
								{
									// Class creation failed					
									throw new System.Exception("Feature class creation failed");
								}
								break;
							}
						case esriDatasetType.esriDTTable:

							{
								if (!CreateObjectClass(xClass))
								{
									// Class creation failed
									throw new System.Exception("Object class creation failed");
								}
								break;
							}	
					} 
				}
			}
			catch (System.Exception xcpt)
			{
				// Oops, abort and clean up
				try
				{	
					// On any failure, every class and domain named in the schema is deleted,
					// unless some of them existed before this call. Errors raised by that cleanup
					// are dropped so the original failure is the one reported.
					if (!bExisted)
						ClearSchema();
				}
				catch (System.Exception)
				{
					// Do nothing
				}
				// The original exception is kept as the inner exception, and the dialog is shown
				// with no owner window.
				Utility.CVException xe = new BuildoutException("Build-Out Schema Creation Failed...", xcpt, ecv_ErrorLevel.Critical);					
				RenmeLix.BasicUI.CVError.ShowError(null, xe);
				aBool = false;
			}
			return aBool;
		}

		/// <summary>
		/// Creates missing domains and patches codes into existing coded-value domains. It then
		/// updates each schema class that already exists in the workspace; absent classes are
		/// skipped, not created. The first class that cannot be opened or updated ends the loop
		/// with false. Any exception, including a wrapped CreateDomain failure, also gives false,
		/// and no dialog is shown.
		/// </summary>
		public bool UpdateSchema()
		{
			bool aBool = true;
			try
			{	
				SchemaReader xSchema = new SchemaReader();

				// Create the domains
				foreach (XmlNode xmlDomain in xSchema.Domains)
				{
					if (!CreateDomain(xmlDomain))
					{
						// Domain creation failed
						throw new System.Exception("Domain creation failed");
					}
				}

				// Verify the object classes
				string sClassName;
				IObjectClass pOC = null;
				IWorkspace2 pWksp2 = (IWorkspace2)_FWksp;
				foreach (XmlNode xClass in xSchema.ObjectClasses)
				{
					sClassName = xClass.Attributes["table"].Value;
					esriDatasetType datasetType = GetDatasetType(xClass);
					// Only classes already present take part, so this never adds a dataset to the
					// workspace.
					if (pWksp2.NameExists[datasetType, sClassName])
					{
						pOC = null;

                        switch (datasetType)
                        {
							case esriDatasetType.esriDTFeatureClass:
								{
									try
									{
										pOC = _FWksp.OpenFeatureClass(sClassName);
									}
									catch
									{
										pOC = null;
										aBool = false;
									}
									break;
								}
							case esriDatasetType.esriDTTable:
								{
									try
									{
										pOC = (IObjectClass)_FWksp.OpenTable(sClassName);
									}
									catch
									{
										pOC = null;
										aBool = false;
									}
									break;
								}
						}

						// pOC is null either when the open failed or when the schema's dataset
						// type is neither a feature class nor a table; both cases stop the update.
						if (pOC == null || !UpdateObjectClass(xClass ,pOC))
						{
							// Class update failed	
							aBool = false;
							break;
						}

						// Clean up
						if (pOC != null)
						{
							System.Runtime.InteropServices.Marshal.ReleaseComObject(pOC);
							pOC = null;
						}
					}
				}
			}
			catch (System.Exception)
			{
				aBool = false;
			}
			return aBool;
		}

		/// <summary>
		/// Returns 0 when the class cannot be opened, so a missing class and an empty one look the
		/// same. It returns -1 only when RowCount itself throws. Otherwise it returns the count of
		/// rows that match the filter.
		/// </summary>
		public int ObjectCount(cvboObjectClasses eClass,
									 IQueryFilter aQueryFilter)
		{
			int iCount = -1;
			ITable aTableClass = null;

			try
			{
				// Open the requested object class
				try
				{
					// The open object is cast to ITable so RowCount can be called; it is released
					// in finally on every path.
					aTableClass = (ITable)OpenObjectClass(eClass);
				}
				catch (System.Exception)
				{
				}

				// No class, null count...
				if (aTableClass == null)
				{
					iCount = 0;
				}
				else
				{
					// Return the object count
					iCount = aTableClass.RowCount(aQueryFilter);
				}
			
			}
			catch (System.Exception)
			{
			}
			finally
			{
				// Clean up
				if (aTableClass != null)
				{
					System.Runtime.InteropServices.Marshal.ReleaseComObject(aTableClass);
					aTableClass = null;
				}
			}			
			return iCount;
		}
		
		public IWorkspace Workspace
		{
			get 
			{
				// Returns the wrapped workspace itself rather than a new reference. Dispose
				// releases it, so it must not be used after the wrapper is disposed.
				return (IWorkspace) _FWksp;
			}
		}

		public IWorkspaceName WorkspaceName
		{
			get 
			{
				// Built from the dataset FullName of the opened workspace; DeleteObjectClass uses
				// it to point a dataset name at this workspace.
				return (IWorkspaceName) ((IDataset) _FWksp).FullName;				
			}
		}

		/// <summary>
		/// Deletes the schema's classes before its domains, so their fields no longer use the
		/// domains when domain deletion runs. Each item that fails shows an Information dialog and
		/// the loop carries on, so one failure does not stop the rest. Only an exception outside
		/// the helpers, such as a schema that cannot be read, shows the Critical dialog.
		/// </summary>
		public bool ClearSchema()
		{
			bool bSuccess = true;
			IFeatureWorkspaceManage pFWM = (IFeatureWorkspaceManage)_FWksp;

			try
			{
				SchemaReader xSchema = new SchemaReader();

				// Delete all object classes and domains
				foreach (XmlNode xClass in xSchema.ObjectClasses)
				{
					if (!DeleteObjectClass(xClass))
					{
						RenmeLix.BasicUI.CVError.ShowError(null, new BuildoutException("Object class deletion failed", ecv_ErrorLevel.Information));
						bSuccess = false;
					}					
				}
				foreach (XmlNode xDomain in xSchema.Domains)
				{
					if (!DeleteDomain(xDomain))
					{
						RenmeLix.BasicUI.CVError.ShowError(null, new BuildoutException("Domain deletion failed", ecv_ErrorLevel.Information));
						bSuccess = false;
					}
				}
			}
			catch (System.Exception xcpt)
			{
				// Trouble...
				Utility.CVException xe = new BuildoutException("Build-Out Schema Clear Failed...", xcpt, ecv_ErrorLevel.Critical);					
				RenmeLix.BasicUI.CVError.ShowError(null, xe);
				bSuccess = false;
			}
			return bSuccess;
		}
        
		/// Return an open IDomain object for the given cvboDomain.
		public IDomain OpenDomain (cvboDomains eDomain)
		{
			string sDomainName = null;
			switch (eDomain)
			{
				case cvboDomains.DOMAIN_AREA_UNITS:
					sDomainName = "CVBO_AREA_UNITS";
					break;

				case cvboDomains.DOMAIN_BUILDING_USE_TYPES:
					sDomainName = "CVBO_BUILDING_USE_TYPES";
					break;

				case cvboDomains.DOMAIN_DENSITY_TYPES:
					sDomainName = "CVBO_DENSITY_TYPES";
					break;

				case cvboDomains.DOMAIN_LINEAR_UNITS:
					sDomainName = "CVBO_LINEAR_UNITS";
					break;

				case cvboDomains.DOMAIN_PERCENT:
					sDomainName = "CVBO_PERCENT";
					break;

				case cvboDomains.DOMAIN_SPATIAL_LAYOUT_PATTERNS:
					sDomainName = "CVBO_SPATIAL_LAYOUT_PATTERNS";
					break;
				
				default:
					sDomainName = null;
					break;
			}

			// The default branch leaves the name null, so this test is what turns an unknown enum
			// value into a null result without calling the workspace.
			if (!string.IsNullOrEmpty(sDomainName))
				return (IDomain)((IWorkspaceDomains)_FWksp).get_DomainByName(sDomainName);
			else
				return null;
		}

		#endregion
                
		#region Schema Creation
		/// <summary>
		/// When the domain is absent, builds a coded-value or range domain from the node, sets its
		/// name, description, field type and default merge and split policies, and adds it to the
		/// workspace. When the domain already exists, it is verified with patching instead. Every
		/// error, including a string domain type, is rethrown with the domain name attached. So
		/// false is returned only when an existing domain fails verification.
		/// </summary>
		private bool CreateDomain(XmlNode xmlDomain)
		{
			bool bCanHazDomain = false;

			// Schema domains
			string sDomainName = xmlDomain.Attributes["name"].Value;
			XmlNode xmlMember = null;
			XmlNodeList xmlMembers = xmlDomain.SelectNodes("member");
			try
			{
				esriFieldType eFieldType = 0;
				object vMinValue=null;
				IWorkspaceDomains pWkspDomains = (IWorkspaceDomains)_FWksp;
				IDomain pDomain = pWkspDomains.get_DomainByName(sDomainName);

				// If the domain exists already, verify it
				if (pDomain == null)
				{
					// ...ok, create it now
					eFieldType = (esriFieldType)Convert.ToInt32(xmlDomain.Attributes["esriFieldType"].Value);
					esriDomainType eDomainType = (esriDomainType)Convert.ToInt32(xmlDomain.Attributes["esriDomainType"].Value);
					switch (eDomainType)
					{
						case(esriDomainType.esriDTCodedValue):
							// Coded domains specify their range of use with explicit 
							// enumerations of fields values.
							ICodedValueDomain pCVD;
							pCVD = new CodedValueDomainClass();
							pDomain = (IDomain)pCVD;
							foreach (XmlNode xmlEntry in xmlMembers)
							{
								// Add a code and its readable value
								xmlMember = xmlEntry;
								// Each code is converted to the domain's field type, and the
								// member's name attribute becomes its description. For example,
								// value "3" with esriFieldTypeSmallInteger becomes Int16 3.
								vMinValue = ConvertValue(xmlEntry.Attributes["value"].Value, eFieldType);
								pCVD.AddCode(vMinValue, xmlEntry.Attributes["name"].Value);
							}
							break;
						case(esriDomainType.esriDTRange):
							// Range domains use a range of values
							IRangeDomain pRD;
							pRD = new RangeDomainClass();
							pDomain = (IDomain)pRD;
							// A range domain reads only the first member node. With no member
							// nodes this becomes a null reference, and it is rethrown as a domain
							// creation error.
							xmlMember = (XmlElement)xmlMembers[0];
							pRD.MinValue = ConvertValue(xmlMember.Attributes["minValue"].Value, eFieldType);
							pRD.MaxValue = ConvertValue(xmlMember.Attributes["maxValue"].Value, eFieldType);
							break;
						case(esriDomainType.esriDTString):
							// String domains are not currently needed by BuildOut.
							throw new NotSupportedException("Create String Domain type not complete");
					}

					// Setup the domain
					pDomain.Name = sDomainName;
					// The description attribute is required; a missing one throws and aborts
					// creation of this domain.
					pDomain.Description = xmlDomain.Attributes["description"].Value;
					pDomain.FieldType = eFieldType;
					pDomain.MergePolicy = esriMergePolicyType.esriMPTDefaultValue;
					pDomain.SplitPolicy = esriSplitPolicyType.esriSPTDefaultValue;

					// Create the domain in the workspace
					pWkspDomains.AddDomain(pDomain);
					// Set only after AddDomain returns, so an error from the workspace leaves the
					// flag false and goes to the rethrow.
					bCanHazDomain = true;
				}
				else
				{
					// ...verify existing domain
					bCanHazDomain = VerifyDomain(xmlDomain, pDomain, true);
				}
			}
			catch (System.Exception xcpt)
			{
				// Oops, domain creation problem
				throw new System.Exception("Can't create domain: " + sDomainName, xcpt);
                                   
			}
			return bCanHazDomain;
		}

		/// <summary>
		/// Walks the workspace domains and compares names trimmed and lowercased, then deletes by
		/// the workspace's own spelling of the name. An absent domain, a domain that cannot be
		/// deleted, or any error all return false. This differs from DeleteObjectClass, which
		/// treats an absent class as success.
		/// </summary>
		private bool DeleteDomain(XmlNode xmlDomain)
		{
			bool bSuccess = false;
			string sDomainName = xmlDomain.Attributes["name"].Value;

			try
			{
				IWorkspaceDomains pFWM = (IWorkspaceDomains)_FWksp;
				bool bExists = false;
				IEnumDomain pEnum = pFWM.Domains;
				pEnum.Reset();
				IDomain pDom = pEnum.Next();
				while (pDom != null)
				{
					if (pDom.Name.Trim().ToLower().Equals(sDomainName.Trim().ToLower()))
					{
						bExists = true;
						break;
					}
					pDom = pEnum.Next();
				}
				
				if (bExists && pFWM.get_CanDeleteDomain(pDom.Name))
				{
					pFWM.DeleteDomain(pDom.Name);
					pDom = null;
					bSuccess = true;
				}
			}
			catch (System.Exception)
			{
				bSuccess = false;
			}
			return bSuccess;
		}

		/// <summary>
		/// Adds each field node to an ObjectClassCreator in schema order, setting nullability,
		/// required, editable, the type-specific settings, the domain and the model name. If the
		/// creator reports it can create the class in this workspace, it does so. Otherwise the
		/// existing table is opened and verified with patching. Errors during setup or creation are
		/// rethrown and then caught by the outer catch, so the caller only ever sees false.
		/// </summary>
		private bool CreateObjectClass(XmlNode xmlObjectClass)
		{
			bool bSuccess = false;
			IObjectClass pOC = null;

			// Schema object class
			string sClassName = xmlObjectClass.Attributes["table"].Value;
			IObjectClassCreator pOCC = null;
			try
			{
				#region Setup Schema
				pOCC = new ObjectClassCreator();
				pOCC.ClassName = sClassName;
				pOCC.ClassAliasName = xmlObjectClass.Attributes["aliasName"].Value;
				pOCC.DatasetType =  GetDatasetType(xmlObjectClass);

				try
				{
					// Setup the schema
					IWorkspaceDomains pWkspDomains = (IWorkspaceDomains)_FWksp;
					XmlNode xmlField = null;
					XmlNodeList xmlFields = xmlObjectClass.SelectNodes("field");
					int iOCFIdx = 0;
					int iFieldIdx = 0;
									
					for (iFieldIdx = 0; iFieldIdx < xmlFields.Count; iFieldIdx++)
					{
						// field in objectclass
						xmlField = xmlFields[iFieldIdx];
						// AddField returns the index of the new field, and every later edit on
						// this iteration goes through that index.
						iOCFIdx = pOCC.AddField((esriFieldType)Convert.ToInt32(xmlField.Attributes.GetNamedItem("esriFieldType").Value), 
										xmlField.Attributes.GetNamedItem("name").Value, 
										xmlField.Attributes.GetNamedItem("aliasName").Value);
						((IFieldEdit)pOCC.Fields.get_Field(iOCFIdx)).IsNullable =  Convert.ToBoolean(xmlField.Attributes.GetNamedItem("isNullable").Value);
						((IFieldEdit)pOCC.Fields.get_Field(iOCFIdx)).Required =  Convert.ToBoolean(xmlField.Attributes.GetNamedItem("required").Value);
						((IFieldEdit)pOCC.Fields.get_Field(iOCFIdx)).Editable =  Convert.ToBoolean(xmlField.Attributes.GetNamedItem("editable").Value);

						// Schema details
						switch (pOCC.Fields.get_Field(iOCFIdx).Type)
						{
							case(esriFieldType.esriFieldTypeSingle | esriFieldType.esriFieldTypeDouble):
								((IFieldEdit)pOCC.Fields.get_Field(iOCFIdx)).Precision =  Convert.ToInt32(xmlField.Attributes.GetNamedItem("precision").Value);
								((IFieldEdit)pOCC.Fields.get_Field(iOCFIdx)).Scale =  Convert.ToInt32(xmlField.Attributes.GetNamedItem("scale").Value);
								((IFieldEdit)pOCC.Fields.get_Field(iOCFIdx)).DomainFixed =  Convert.ToBoolean(xmlField.Attributes.GetNamedItem("domainFixed").Value);
								// An empty defaultValue attribute means no default is set; any
								// other text must parse as the field's numeric type or setup
								// fails.
								if (xmlField.Attributes.GetNamedItem("defaultValue").Value != "")
								((IFieldEdit)pOCC.Fields.get_Field(iOCFIdx)).DefaultValue = Convert.ToDouble(xmlField.Attributes.GetNamedItem("defaultValue").Value);
								break;
							case(esriFieldType.esriFieldTypeSmallInteger):
								((IFieldEdit)pOCC.Fields.get_Field(iOCFIdx)).Precision =  Convert.ToInt32(xmlField.Attributes.GetNamedItem("precision").Value);
								((IFieldEdit)pOCC.Fields.get_Field(iOCFIdx)).DomainFixed =  Convert.ToBoolean(xmlField.Attributes.GetNamedItem("domainFixed").Value);
								if (xmlField.Attributes.GetNamedItem("defaultValue").Value != "")
									((IFieldEdit)pOCC.Fields.get_Field(iOCFIdx)).DefaultValue = Convert.ToInt32(xmlField.Attributes.GetNamedItem("defaultValue").Value);
								break;
							case(esriFieldType.esriFieldTypeString):
								((IFieldEdit)pOCC.Fields.get_Field(iOCFIdx)).Length =  Convert.ToInt32(xmlField.Attributes.GetNamedItem("length").Value);
								((IFieldEdit)pOCC.Fields.get_Field(iOCFIdx)).DomainFixed =  Convert.ToBoolean(xmlField.Attributes.GetNamedItem("domainFixed").Value);
								if (xmlField.Attributes.GetNamedItem("defaultValue").Value != "")
									((IFieldEdit)pOCC.Fields.get_Field(iOCFIdx)).DefaultValue = xmlField.Attributes.GetNamedItem("defaultValue").Value;
								break;
						}
						// The domain is looked up by name, so it must already exist in the
						// workspace; a name that is not found assigns null.
						if (xmlField.Attributes.GetNamedItem("domain").Value != "")
							((IFieldEdit)pOCC.Fields.get_Field(iOCFIdx)).Domain = pWkspDomains.get_DomainByName(xmlField.Attributes.GetNamedItem("domain").Value);
						((IModelInfo)(pOCC.Fields.get_Field(iOCFIdx))).ModelName = 
							xmlField.Attributes.GetNamedItem("modelName").Value;
					}
				}
				catch (System.Exception xcpt)
				{
					// Tab setup field
					throw new System.Exception("Can't setup objectclass creator: " + sClassName, xcpt);
				}
				#endregion

				// Create the table.
				// The workspace query table is supported in 8.1 and later.
				IWorkspace2 pWkspQry = null;
				pWkspQry = (IWorkspace2)_FWksp;
				if (pOCC.CanCreate(pWkspQry))
				{
					try
					{
						// Only a non-null result counts as success; the created class is released
						// at once and is not returned.
						pOC = pOCC.CreateObjectClass(_FWksp);

						// If we've made it this far, conversion was a success.
						if (pOC != null)
							bSuccess = true;
					}
					catch (System.Exception xcpt)
					{
						// Unable to create object class
						throw new System.Exception("Can't create objectclass: " + sClassName, xcpt);
					}
					finally
					{
						// Clean up
						if (pOC != null)
						{
							// Runs only when a class was created; the creator reference is dropped
							// along with it.
							System.Runtime.InteropServices.Marshal.ReleaseComObject(pOC);
							pOC = null;
							 pOCC = null;
						}
					}
				}
				else
				{
					// In the unlikely case that the object named 
					// already exists, verify that it matches the
					// schema file.
					try
					{
						// The class is opened as a table even when it is a feature class. Patching
						// may add fields that are missing.
						pOC = (IObjectClass)_FWksp.OpenTable(sClassName);
						bSuccess = VerifyObjectClass(xmlObjectClass, pOC, true);
					}
					catch (System.Exception)
					{
						// Couldn't create table, not new, can't open, broke
						bSuccess=false ;
					}
					finally
					{
						// Clean up
						if (pOC != null)
						{
							System.Runtime.InteropServices.Marshal.ReleaseComObject(pOC);
							pOC = null;
						}
					}
				}
			} 
			catch (System.Exception)
			{
				// Nope!
				bSuccess=false;
			}
			return bSuccess;
		}

		/// <summary>
		/// Follows the same steps as CreateObjectClass, plus spatial-reference preparation and a
		/// geometry field. The spatial reference is cloned, its four domain values are read, its
		/// high-precision flag is set from the geodatabase release, and the same four values are
		/// written back. The geometry definition comes from the field's geometryDef child element.
		/// </summary>
		private bool CreateFeatureClass(XmlNode xmlObjectClass, ISpatialReference aSpatRef)
		{
			bool bSuccess = false;
			IFeatureClass pFC = null;

			// Schema object class
			string sClassName = (string) xmlObjectClass.Attributes["table"].Value;
			IFeatureClassCreator pFCC = null;
			try
			{
				#region Setup Schema
				pFCC = new FeatureClassCreator();
				pFCC.ClassName = sClassName;
				pFCC.ClassAliasName = xmlObjectClass.Attributes["aliasName"].Value;
				pFCC.DatasetType = GetDatasetType(xmlObjectClass);

				try
				{
					// GeoDataset1 seems to mode low=(0.5, 0.1) for the diagonal extents
					// (compared to the geodatabase exterer initialization of xmin=-7.98056e7, ymin=-1.99514e7,
					// xmax=5.25186e8, ymax=1.79587e8 on the point to obtain default extent)
					// The suggested work around is to recalculate the SR
					aSpatRef = (ISpatialReference)((IClone)aSpatRef).Clone();
					IGeodatabaseRelease pGBRel=(IGeodatabaseRelease)_FWksp;
					double dXOrigin = 0.0;
					double dYOrigin = 0.0;
					double dXYUnits = 0.0;
					double dZOrigin = 0.0;
					aSpatRef.GetDomain(out dXOrigin, 
						out dYOrigin, 
						out dXYUnits, 
						out  dZOrigin);
					// High precision is set for release 2.2 or later. For example, release 2.1
					// gets low precision, while 2.2 and 3.0 get high precision.
					if (pGBRel.MajorVersion > 2 || (pGBRel.MajorVersion == 2 && pGBRel.MinorVersion>=2))
						((IControlPrecision2)aSpatRef).IsHighPrecision = true;
					else
						((IControlPrecision2)aSpatRef).IsHighPrecision = false;
					// The domain values read before the precision change are written back
					// unchanged.
					aSpatRef.SetDomain(dXOrigin, dYOrigin, dXYUnits, dZOrigin);

					// Setup the schema
					IWorkspaceDomains pWkspDomains = (IWorkspaceDomains)_FWksp;
					XmlNode xmlField = null;
					XmlNodeList xmlFields = xmlObjectClass.SelectNodes("field");
					XmlNode xmlGeom = null;
					int iOCFIdx = 0;
					int iFieldIdx = 0;
									
					for (iFieldIdx = 0; iFieldIdx < xmlFields.Count; iFieldIdx++)
					{
						// field in feature class
						xmlField = xmlFields[iFieldIdx];
						// The type is kept in its own variable because the switch must see the
						// geometry type before the field is edited.
						esriFieldType eFieldType = (esriFieldType)Convert.ToInt32(xmlField.Attributes.GetNamedItem("esriFieldType").Value);
						iOCFIdx = pFCC.AddField((esriFieldType)Convert.ToInt32(xmlField.Attributes.GetNamedItem("esriFieldType").Value), 
										xmlField.Attributes.GetNamedItem("name").Value, 
										xmlField.Attributes.GetNamedItem("aliasName").Value);
						((IFieldEdit)pFCC.Fields.get_Field(iOCFIdx)).IsNullable =  Convert.ToBoolean(xmlField.Attributes.GetNamedItem("isNullable").Value);
						((IFieldEdit)pFCC.Fields.get_Field(iOCFIdx)).Required =  Convert.ToBoolean(xmlField.Attributes.GetNamedItem("required").Value);
						((IFieldEdit)pFCC.Fields.get_Field(iOCFIdx)).Editable =  Convert.ToBoolean(xmlField.Attributes.GetNamedItem("editable").Value);

						// Schema details
						switch (eFieldType)
						{
							case(esriFieldType.esriFieldTypeGeometry):
								// The geometryDef child is required for a geometry field; without
								// it the next lines throw and field setup fails.
								xmlGeom = xmlField.SelectSingleNode("geometryDef");
								double dGridSize = 0.0;
								IGeometryDefEdit pGDE = (IGeometryDefEdit)pFCC.Fields.get_Field(iOCFIdx).GeometryDef;
								pGDE.AvgNumPoints = Convert.ToInt32(xmlGeom.Attributes.GetNamedItem("avgNumPoints").Value);
								pGDE.GeometryType = (esriGeometryType)Convert.ToInt32(xmlGeom.Attributes.GetNamedItem("esriGeometryType").Value);
								pGDE.HasM = Convert.ToBoolean(xmlGeom.Attributes.GetNamedItem("hasM").Value);
								pGDE.HasZ = Convert.ToBoolean(xmlGeom.Attributes.GetNamedItem("hasZ").Value);
								pGDE.SpatialReference = aSpatRef;
								// Exactly one grid level is defined, and its size is the 0.0 held
								// in dGridSize.
								pGDE.GridCount = 1;
								pGDE.set_GridSize(0,dGridSize);
								break;
							case(esriFieldType.esriFieldTypeSingle | esriFieldType.esriFieldTypeDouble):
								((IFieldEdit)pFCC.Fields.get_Field(iOCFIdx)).Precision =  Convert.ToInt32(xmlField.Attributes.GetNamedItem("precision").Value);
								((IFieldEdit)pFCC.Fields.get_Field(iOCFIdx)).Scale =  Convert.ToInt32(xmlField.Attributes.GetNamedItem("scale").Value);
								((IFieldEdit)pFCC.Fields.get_Field(iOCFIdx)).DomainFixed =  Convert.ToBoolean(xmlField.Attributes.GetNamedItem("domainFixed").Value);
								if (xmlField.Attributes.GetNamedItem("defaultValue").Value != "")
									((IFieldEdit)pFCC.Fields.get_Field(iOCFIdx)).DefaultValue = Convert.ToDouble(xmlField.Attributes.GetNamedItem("defaultValue").Value);
								break;
							case(esriFieldType.esriFieldTypeSmallInteger):
								((IFieldEdit)pFCC.Fields.get_Field(iOCFIdx)).Precision =  Convert.ToInt32(xmlField.Attributes.GetNamedItem("precision").Value);
								((IFieldEdit)pFCC.Fields.get_Field(iOCFIdx)).DomainFixed =  Convert.ToBoolean(xmlField.Attributes.GetNamedItem("domainFixed").Value);
								if (xmlField.Attributes.GetNamedItem("defaultValue").Value != "")
									((IFieldEdit)pFCC.Fields.get_Field(iOCFIdx)).DefaultValue = Convert.ToInt32(xmlField.Attributes.GetNamedItem("defaultValue").Value);
								break;
							case(esriFieldType.esriFieldTypeString):
								((IFieldEdit)pFCC.Fields.get_Field(iOCFIdx)).Length =  Convert.ToInt32(xmlField.Attributes.GetNamedItem("length").Value);
								((IFieldEdit)pFCC.Fields.get_Field(iOCFIdx)).DomainFixed =  Convert.ToBoolean(xmlField.Attributes.GetNamedItem("domainFixed").Value);
								if (xmlField.Attributes.GetNamedItem("defaultValue").Value != "")
									((IFieldEdit)pFCC.Fields.get_Field(iOCFIdx)).DefaultValue = xmlField.Attributes.GetNamedItem("defaultValue").Value;
								break;
						}
						if (xmlField.Attributes.GetNamedItem("domain").Value != "")
							((IFieldEdit)pFCC.Fields.get_Field(iOCFIdx)).Domain = pWkspDomains.get_DomainByName(xmlField.Attributes.GetNamedItem("domain").Value);
						((IModelInfo)(pFCC.Fields.get_Field(iOCFIdx))).ModelName = 
							xmlField.Attributes.GetNamedItem("modelName").Value;
					}
				}
				catch (System.Exception xcpt)
				{
					// Tab setup field
					throw new System.Exception("Can't setup objectclass creator: " + sClassName, xcpt);
				}
				#endregion

				// Create the table.
				// The workspace query table is supported in 8.1 and later.
				IWorkspace2 pWksp2 = (IWorkspace2)_FWksp;
                
				// If the creator reports it cannot create the class, it is taken to exist already
				// and is verified below.
				if (pFCC.CanCreate(pWksp2))
				{
					try
					{
						pFC = pFCC.CreateFeatureClass(_FWksp);

						// If we've made it this far, conversion was a success.
						if (pFC != null)
							bSuccess = true;
					}
					catch (System.Exception xcpt)
					{
						// Unable to create object class
						throw new System.Exception("Can't create objectclass: " + sClassName, xcpt);
					}
					finally
					{
						// Clean up
						if (pFC != null)
						{
							System.Runtime.InteropServices.Marshal.ReleaseComObject(pFC);
							pFC = null;
                            pFCC = null;
						}
					}
				}
				else
				{
					// In the unlikely case that the object named 
					// already exists, verify that it matches the
					// schema file.
					try
					{
						// This is opened as a feature class, so a table with this name fails here
						// and gives false.
						pFC = _FWksp.OpenFeatureClass(sClassName);
						bSuccess = VerifyObjectClass(xmlObjectClass, pFC, true);
					}
					catch (System.Exception)
					{
						// Couldn't create feature class, not new, can't open, broke
						bSuccess=false ;
					}
					finally
					{
						// Clean up
						if (pFC != null)
						{
							System.Runtime.InteropServices.Marshal.ReleaseComObject(pFC);
							pFC = null;
						}
					}
				}
			} 
			catch (System.Exception)
			{
				// Nope!
				bSuccess=false;
			}
			return bSuccess;
		}

		/// <summary>
		/// A class absent from the workspace counts as success. Otherwise an ObjectClassName for
		/// this workspace is built and deleted by name, and false is returned if the workspace
		/// reports it cannot be deleted or if any error occurs.
		/// </summary>
		private bool DeleteObjectClass(XmlNode xmlObjectClass)
		{
			bool bSuccess = false;

			string sObjectClass = (string) xmlObjectClass.Attributes["table"].Value;
			esriDatasetType eDatasetType = 0;
            
			try
			{
				// Object class existence test
				IWorkspace2 pWkspEx = null;
				pWkspEx = (IWorkspace2)_FWksp;

				eDatasetType = GetDatasetType(xmlObjectClass);

				if (pWkspEx.NameExists[eDatasetType, sObjectClass])
				{
					// Delete the objectclass
					IDatasetName pDSName = null;
					// The dataset name needs both the class name and this workspace's name before
					// the workspace can act on it through IName.
					pDSName = new ObjectClassNameClass();
					pDSName.Name = sObjectClass;
					pDSName.WorkspaceName = this.WorkspaceName;
					IName pN = (IName) pDSName;
					IFeatureWorkspaceManage pFWM = null;
					pFWM = (IFeatureWorkspaceManage)_FWksp;
					if (pFWM.CanDelete(pN))
					{
						pFWM.DeleteByName(pDSName);
						bSuccess = true;
					}
				}
				else
				{
					// Class doesn't exist
					bSuccess = true;
				}
			}
            catch (System.Exception)
            {
                bSuccess = false;
			}			
			return bSuccess;
		}
		#endregion

		#region Verification
		/// <summary>
		/// Any error, including an unsupported string domain, gives false. For coded-value domains,
		/// each XML value is searched among the existing codes by its lowercased string form; the
		/// names of codes that are found are never compared. When bPatch is set, missing codes are
		/// added. Range domains compare both bounds as doubles. For example, XML bounds 0 and 100
		/// match a 0..100 domain, but a 0..99 domain gives false.
		/// </summary>
		private bool VerifyDomain(XmlNode xmlDomain, IDomain aDomain, bool bPatch)
		{
			bool bIsGood = true;
			try
			{
				XmlNode xmlMember = null;
				XmlNodeList xmlMembers = xmlDomain.SelectNodes("member");
				if ((int)aDomain.FieldType == Convert.ToInt32(xmlDomain.Attributes["esriFieldType"].Value))
				{
					// Field type is correct, check the domain type
					esriDomainType eDomainType = (esriDomainType) Convert.ToInt32(xmlDomain.Attributes["esriDomainType"].Value);
					switch (eDomainType)
					{
						case(esriDomainType.esriDTCodedValue):
							// Coded value
							if (aDomain.Type == esriDomainType.esriDTCodedValue)
							{
								// Coded value, check the values
								ICodedValueDomain vDomain = (ICodedValueDomain)aDomain;
								string lName = null;
								string lValue = null;
								int iIndex = 0;
								bool bPatchIt = false;
								foreach (XmlNode xmlEntry in xmlMembers)
								{
									xmlMember = xmlEntry;
									lName = xmlEntry.Attributes["name"].Value.ToLower();
									lValue = xmlEntry.Attributes["value"].Value.ToLower();
									bPatchIt = true;
									// The comparison is on text, so an Int16 code 5 matches XML
									// "5" but would not match "5.0".
									for (iIndex = 0; iIndex < vDomain.CodeCount ; iIndex++)
									{
										if (Convert.ToString(vDomain.get_Value(iIndex)).ToLower().Equals(lValue))
										{
											bPatchIt = false;
											break;
										}
									}
									// Add value if requested
									if ((bPatch) & (bPatchIt))
									{
										// Add the code to the domain
										try
										{
											// The added code is converted to the domain's field
											// type and keeps the member name as written.
											vDomain.AddCode(ConvertValue(xmlEntry.Attributes["value"].Value, aDomain.FieldType), xmlEntry.Attributes["name"].Value);
										}
										catch (System.Exception)
										{
											// Can't add, this is a fatal error
											bIsGood = false;
										}

									}
								}
							}
							else
							{
								// Not coded value, fatal
								bIsGood = false;
							}
							break;
						case(esriDomainType.esriDTRange):
							// Range
							if (aDomain.Type == esriDomainType.esriDTRange)
							{
								// Range, verify
								IRangeDomain vDomain = (IRangeDomain)aDomain;
								// Only the first member node holds the bounds, just as in
								// CreateDomain.
								xmlMember = (XmlElement)xmlMembers[0];
								if ((Convert.ToDouble(vDomain.MinValue) != Convert.ToDouble(xmlMember.Attributes["minValue"].Value)) |
									(Convert.ToDouble(vDomain.MaxValue) != Convert.ToDouble(xmlMember.Attributes["maxValue"].Value)))
									bIsGood = false;
							}
							else
							{
								// Not range, fatal
								bIsGood = false;
							}
							break;
						case(esriDomainType.esriDTString):
							// String domains are not currently needed by BuildOut.
							throw new NotSupportedException("Create String Domain type not complete");
					}
				}
			}
			catch (System.Exception)
			{
				bIsGood = false;
			}
			return bIsGood;
		}

		/// <summary>
		/// First requires that a schema feature class really is an IFeatureClass. Then each schema
		/// field is found by name. A missing field is added when bPatch is set; otherwise it is a
		/// mismatch and the loop stops. For an existing field, the type, string length, domain name
		/// and model name are checked. Fields in the class that the schema does not list are
		/// ignored.
		/// </summary>
		private bool VerifyObjectClass(XmlNode xmlObjectClass, IObjectClass aObjectClass, bool bPatch)
		{
			bool bMatch = true;
			try
			{
				// Verify shape/standalone
				if (((esriDatasetType)Convert.ToInt32(xmlObjectClass.Attributes.GetNamedItem("esriDatasetType").Value) == 
					esriDatasetType.esriDTFeatureClass) &&(!(aObjectClass is IFeatureClass)))
				{
					// Feature class / shape mismatch
					bMatch = false;
				}
				else
				{
					XmlNode xmlField = null;
					XmlNodeList xmlFields = xmlObjectClass.SelectNodes("field");
					int iFieldIndex = 0;
					int iOCFieldIndex = 0;
					for (iFieldIndex=0; iFieldIndex < xmlFields.Count; iFieldIndex++)
					{
						// Get the existing field index
						xmlField = xmlFields[iFieldIndex];
						// FindField returns -1 when the name is not in the class.
						iOCFieldIndex = aObjectClass.FindField(xmlField.Attributes.GetNamedItem("name").Value);
						if (iOCFieldIndex == -1)
						{
							// Patch a missing field
							if (bPatch)
							{
								try
								{
									string sDomain = xmlField.Attributes.GetNamedItem("domain").Value.Trim();
									IDomain pDomain = null;
									if (sDomain.Length > 0)
									{
										IWorkspaceDomains pWorkspaceDomains = (IWorkspaceDomains)_FWksp;
										pDomain = pWorkspaceDomains.get_DomainByName(sDomain);
									}										
									// The added field is forced to nullable whatever the schema
									// says. Its domain is looked up only when the trimmed domain
									// attribute is not blank.
									IField pField = SchemaReader.XMLtoIField(xmlField, pDomain, true);
									aObjectClass.AddField(pField);
								}
								catch (System.Exception)
								{
									// Failed to patch it
									bMatch = false;
									break;
								}
							}
							else
							{
								// No patch, mismatch
								bMatch = false;
								break;
							}
						}
						else
						{
							// Compare existing field
							IField pField = aObjectClass.Fields.get_Field(iOCFieldIndex);
							// Field type
							if ((int)pField.Type == Convert.ToInt32(xmlField.Attributes.GetNamedItem("esriFieldType").Value))
							{
								// Field string length
								if ((pField.Type == esriFieldType.esriFieldTypeString) &&
									(pField.Length != Convert.ToInt32(xmlField.Attributes.GetNamedItem("length").Value)))
								{
									// String has wrong length
									bMatch = false;
								}
							}
							else
							{
								// Field types don't match
								bMatch = false;
								break;
							}
							// Field domain name
							if (((pField.Domain != null) &&
								(pField.Domain.Name != (string)xmlField.Attributes.GetNamedItem("domain").Value)))
							{
								// Field domain doesn't match
								bMatch = false;
								break;
							}
							// Model name
							if (!((IModelInfo)pField).ModelName.Trim().ToLower().Equals(
								xmlField.Attributes.GetNamedItem("modelName").Value.Trim().ToLower()))
							{
								// Model name doesn't match
								bMatch = false;
								break;
							}
						}
					}
				}
			}
			catch (System.Exception)
			{
				bMatch = false;
			}
			return bMatch;
		}

		/// <summary>
		/// After the feature-class check, aligns the class alias, adds missing fields, and for each
		/// existing field aligns the model name, alias, default value and domain. Each change takes
		/// an exclusive schema lock and drops back to a shared lock in finally. A type or
		/// string-length mismatch cannot be altered here, so it stops with false. Failed alias or
		/// model-name changes set false but carry on, while failed default or domain changes are
		/// ignored.
		/// </summary>
		private bool UpdateObjectClass(XmlNode xmlObjectClass, IObjectClass aObjectClass)
		{
			bool bSuccess = true;
			try
			{
				// Verify shape/standalone
				if ((esriDatasetType)Convert.ToInt32(xmlObjectClass.Attributes.GetNamedItem("esriDatasetType").Value) == 
					esriDatasetType.esriDTFeatureClass && !(aObjectClass is IFeatureClass))
				{
					// Feature class / shape mismatch
					bSuccess = false;
				}
				if (bSuccess)
				{						
					// Plain as-casts: if the class lacks these interfaces, the first change that
					// needs them throws. A throw inside a change's own try is absorbed there, and
					// a throw in its finally is caught by the outer catch, which returns false.
					IClassSchemaEdit3 aSchemaEdit = (aObjectClass as IClassSchemaEdit3);
					ISchemaLock aSchemaLock = aObjectClass as ISchemaLock;
					string aAliasName = xmlObjectClass.Attributes.GetNamedItem("aliasName").Value;
					// An empty alias attribute leaves the class alias as it is.
					if (!string.IsNullOrEmpty(aAliasName) &&
						aObjectClass.AliasName != aAliasName)
					{
						try
						{
							aSchemaLock.ChangeSchemaLock(esriSchemaLock.esriExclusiveSchemaLock);
							aSchemaEdit.AlterAliasName(aAliasName);
						}
						catch (Exception e)
						{
							bSuccess = false;
						}
						finally
						{
							// The lock is returned to shared even when taking the exclusive lock
							// or the edit itself failed.
							aSchemaLock.ChangeSchemaLock(esriSchemaLock.esriSharedSchemaLock);
						}
					}				
					XmlNode xmlField = null;
					XmlNodeList xmlFields = xmlObjectClass.SelectNodes("field");
					int iFieldIndex = 0;
					int iOCFieldIndex = 0;
					for (iFieldIndex=0; iFieldIndex < xmlFields.Count; iFieldIndex++)
					{
						// Get the existing field index
						xmlField = xmlFields[iFieldIndex];
						iOCFieldIndex = aObjectClass.FindField(xmlField.Attributes.GetNamedItem("name").Value);
						if (iOCFieldIndex == -1)
						{
							try
							{							
								string sDomain = xmlField.Attributes.GetNamedItem("domain").Value.Trim();
								IDomain pDomain = null;
								if (sDomain.Length > 0)
								{
									IWorkspaceDomains pWorkspaceDomains = (IWorkspaceDomains)_FWksp;
									pDomain = pWorkspaceDomains.get_DomainByName(sDomain);
								}										
								IField pField = SchemaReader.XMLtoIField(xmlField, pDomain, true);
								// New fields go through the same forced-nullable conversion as
								// patching in VerifyObjectClass.
								aObjectClass.AddField(pField);
							}
							catch (System.Exception)
							{
								// Failed to patch it
								bSuccess = false;
								break;
							}
						}
						else
						{
							// Compare existing field
							IField pField = aObjectClass.Fields.get_Field(iOCFieldIndex);
							// Compared exactly here, unlike VerifyObjectClass's trimmed,
							// case-insensitive compare, so a difference only in case is rewritten.
							string aModelName = xmlField.Attributes.GetNamedItem("modelName").Value;
							if (((IModelInfo)pField).ModelName != aModelName)
							{
								try
								{
									aSchemaLock.ChangeSchemaLock(esriSchemaLock.esriExclusiveSchemaLock);
									aSchemaEdit.AlterFieldModelName(pField.Name, 
										aModelName);
								}
								catch (System.Exception e)
								{
									// Model name change failed
									bSuccess = false;
								}
								finally
								{
									aSchemaLock.ChangeSchemaLock(esriSchemaLock.esriSharedSchemaLock);
								}
							}
							// The same variable is reused, first for the alias and then for the
							// type text; it no longer holds the model name.
							aModelName = xmlField.Attributes.GetNamedItem("aliasName").Value;
							if (pField.AliasName != aModelName)
							{
								try
								{
									aSchemaLock.ChangeSchemaLock(esriSchemaLock.esriExclusiveSchemaLock);
									aSchemaEdit.AlterFieldAliasName(pField.Name, 
										xmlField.Attributes.GetNamedItem("aliasName").Value);
								}
								catch (System.Exception e)
								{
									// Alias name change failed
									bSuccess = false;
								}
								finally
								{
									aSchemaLock.ChangeSchemaLock(esriSchemaLock.esriSharedSchemaLock);
								}
							}
							aModelName = xmlField.Attributes.GetNamedItem("esriFieldType").Value;
							// Field type
							if ((int)pField.Type != Convert.ToInt32(aModelName))
							{
								// Field types don't match
								bSuccess = false;
								break;
							}
							// Field string length
							if ((pField.Type == esriFieldType.esriFieldTypeString) &&
								(pField.Length != Convert.ToInt32(xmlField.Attributes.GetNamedItem("length").Value)))
							{
								// String has wrong length
								bSuccess = false;
								break;
							}
							// A non-empty default is passed as text and applied on every run,
							// whether or not it already matches. OID and geometry fields are
							// skipped.
							string aDefaultValue = xmlField.Attributes.GetNamedItem("defaultValue").Value.Trim();
							if (aDefaultValue != null &&
								aDefaultValue != string.Empty &&
								(pField.Type != esriFieldType.esriFieldTypeOID && 
								pField.Type != esriFieldType.esriFieldTypeGeometry))
							{
								try
								{
									aSchemaLock.ChangeSchemaLock(esriSchemaLock.esriExclusiveSchemaLock);
									aSchemaEdit.AlterDefaultValue(pField.Name, aDefaultValue);
								}
								catch (System.Exception e)
								{
								}
								finally
								{
									aSchemaLock.ChangeSchemaLock(esriSchemaLock.esriSharedSchemaLock);
								}
							}							
							
							// Field domain name
							aDefaultValue = xmlField.Attributes.GetNamedItem("domain").Value.Trim();
							IDomain targetDomain = null;
							// A domain is applied only when the schema names one, the workspace
							// has it, it differs from the field's current domain, and its field
							// type equals the field's type. A schema field with no domain leaves
							// any existing domain in place.
							if (aDefaultValue.Length > 0)
							{
								IWorkspaceDomains pWorkspaceDomains = (IWorkspaceDomains)_FWksp;
								targetDomain = pWorkspaceDomains.get_DomainByName(aDefaultValue);
								if (targetDomain != null &&
									pField.Domain != targetDomain &&
									pField.Type == targetDomain.FieldType)
								{
									try
									{
										aSchemaLock.ChangeSchemaLock(esriSchemaLock.esriExclusiveSchemaLock);
										aSchemaEdit.AlterDomain(pField.Name, targetDomain);
									}
									catch (System.Exception e)
									{
										// Field's domain couldn't be set
									}
									finally
									{
										aSchemaLock.ChangeSchemaLock(esriSchemaLock.esriSharedSchemaLock);
									}
								}
							}
						}
					}
				}
			}
			catch (System.Exception)
			{
				bSuccess = false;
			}
			return bSuccess;
		}

		#endregion
	
		#region Conversion Utilities
		/// <summary>
		/// Double, integer, single and small-integer types are converted with Convert, which uses
		/// the current culture; every other type keeps the string. For example, "12" with
		/// esriFieldTypeInteger becomes Int32 12, and "abc" for a numeric type throws
		/// FormatException.
		/// </summary>
		private object ConvertValue(string value, ESRI.ArcGIS.Geodatabase.esriFieldType type)
		{
			object val;
            switch (type)
            {
               	case(esriFieldType.esriFieldTypeDouble):
							val = Convert.ToDouble(value);
							break;
						case(esriFieldType.esriFieldTypeInteger):
							val = Convert.ToInt32(value);
							break;
						case(esriFieldType.esriFieldTypeSingle):
							val =Convert.ToSingle(value);
							break;
						case(esriFieldType.esriFieldTypeSmallInteger):
							val = Convert.ToInt16(value);
							break;
						default:
							val = value;
							break;
            }
            return val;
		}

        private esriDatasetType GetDatasetType(XmlNode node)
        {          
            // A missing attribute throws a null reference, and non-numeric text throws
            // FormatException. Callers rely on their own catch blocks for both.
            return (esriDatasetType)int.Parse(node.Attributes["esriDatasetType"].Value);
        }
		#endregion

        #region IWorkspaceEdit Members

        /// <summary>
        /// Every IWorkspaceEdit member forwards to the wrapped workspace, so the rules for calling
        /// and ordering them are those of that workspace, such as starting editing before starting
        /// an edit operation.
        /// </summary>
        public void AbortEditOperation()
        {
            ((IWorkspaceEdit)_FWksp).AbortEditOperation();
        }

        public void DisableUndoRedo()
        {
            ((IWorkspaceEdit)_FWksp).DisableUndoRedo();
        }

        public void EnableUndoRedo()
        {
            ((IWorkspaceEdit)_FWksp).EnableUndoRedo();
        }

        /// <summary>
        /// The wrapped workspace fills the ref flag; the same pattern holds for HasRedos and
        /// HasUndos.
        /// </summary>
        public void HasEdits(ref bool pHasEdits)
        {
            ((IWorkspaceEdit)_FWksp).HasEdits(ref pHasEdits);
        }

        public void HasRedos(ref bool pHasRedos)
        {
            ((IWorkspaceEdit)_FWksp).HasRedos(ref pHasRedos);
        }

        public void HasUndos(ref bool pHasUndos)
        {
            ((IWorkspaceEdit)_FWksp).HasUndos(ref pHasUndos);
        }

        public bool IsBeingEdited()
        {
            return ((IWorkspaceEdit)_FWksp).IsBeingEdited();                     
        }

        public void RedoEditOperation()
        {
            ((IWorkspaceEdit)_FWksp).RedoEditOperation();
        }

        /// <summary>
        /// withUndoRedo is passed straight through and decides whether the session records undo
        /// history.
        /// </summary>
        public void StartEditing(bool withUndoRedo)
        {
            ((IWorkspaceEdit)_FWksp).StartEditing(withUndoRedo);            
        }

        public void StartEditOperation()
        {
            ((IWorkspaceEdit)_FWksp).StartEditOperation();
        }

        /// <summary>
        /// saveEdits is passed straight through; false discards the session's edits.
        /// </summary>
        public void StopEditing(bool saveEdits)
        {
            ((IWorkspaceEdit)_FWksp).StopEditing(saveEdits);
        }

        public void StopEditOperation()
        {
            ((IWorkspaceEdit)_FWksp).StopEditOperation();
        }

        public void UndoEditOperation()
        {
            ((IWorkspaceEdit)_FWksp).UndoEditOperation();
        }

        #endregion

        #region SchemaReader
        #region Private Class
        /// <summary>
        /// Each instance reads the embedded cvbo_schema.xml resource in full and keeps its
        /// BuildOutGeodatabase root. Every public schema method builds its own reader, so the XML
        /// is parsed again on each call.
        /// </summary>
        private class SchemaReader
		{	
			private XmlDocument _xmlDoc;
			private XmlNode _xmlGDB;

			public SchemaReader()
			{
				StreamReader tr = new StreamReader(BOResourceLoader.GetStream("cvbo_schema.xml"));
				string lset = tr.ReadToEnd();				
				_xmlDoc = new XmlDocument();
				_xmlDoc.LoadXml(lset);
				// Returns null if the resource has no BuildOutGeodatabase root, and then the
				// Domains and ObjectClasses getters throw.
				_xmlGDB = _xmlDoc.SelectSingleNode("BuildOutGeodatabase");
			}

			public XmlNodeList Domains
			{
				[System.Diagnostics.DebuggerStepThrough]
				get
				{
					// Return domains from the schema
					XmlDocument xmlDoc = new XmlDocument();
					// A deep import into a new document on each read, so callers get copies whose
					// node identity differs between reads.
					XmlNode xmlRet = xmlDoc.ImportNode(_xmlGDB, true);
					return xmlRet.SelectNodes("domain");				
				}
			}

			public XmlNodeList ObjectClasses 
			{
				[System.Diagnostics.DebuggerStepThrough]
				get
				{
					// Return object classes from the schema
					XmlDocument xmlDoc = new XmlDocument();
					XmlNode xmlRet = xmlDoc.ImportNode(_xmlGDB, true);
					return xmlRet.SelectNodes("objectClass");
				}
			}
			
			/// <summary>
			/// Matches the name attribute, not the table attribute, trimmed and lowercased against
			/// the table constants. Three classes throw NotSupportedException. Building footprints
			/// is not listed, so its name stays null, nothing matches, and the result is null.
			/// </summary>
			public XmlNode GetObjectClass(cvboObjectClasses eObjectClass)
			{
				// Return schema root node for the requested object class.
				string sClassName = null;
				switch (eObjectClass)
				{
					case cvboObjectClasses.CLASS_BUILDABLEAREA:
						sClassName = TABLE_BUILDABLEAREA.Trim().ToLower();
						break;
					case cvboObjectClasses.CLASS_BUILDINGS:
						sClassName = TABLE_BUILDINGS.Trim().ToLower();
						break;
					case cvboObjectClasses.CLASS_LANDUSES:
						throw new NotSupportedException();
					case cvboObjectClasses.CLASS_MIXEDUSEBUILDINGS:
						throw new NotSupportedException();
					case cvboObjectClasses.CLASS_DDDMODELS:
						throw new NotSupportedException();
				}

				// Find the class with the requested name
				foreach (XmlNode xObjectClass in ObjectClasses)
				{
					if (xObjectClass.Attributes.GetNamedItem("name").Value.Trim().ToLower().Equals(sClassName))
					{
						return xObjectClass;
					}
				}
				return null;
			}

			// Returns a list of fields in the specified BuildOut object class.
			public XmlNodeList GetFields(cvboObjectClasses eObjectClass)
			{
				// A null object-class node here becomes a NullReferenceException for the caller.
				return GetObjectClass(eObjectClass).SelectNodes("field");
			}

			public static IField XMLtoIField(XmlNode xmlField, IDomain aDomain)
			{
				// This overload keeps the schema's own nullability.
				return XMLtoIField(xmlField, aDomain, false);
			}

			/// <summary>
			/// Builds a standalone field from the node, with ForceNullable able to turn on
			/// nullability but never turn it off. Any error returns null instead of throwing, so a
			/// caller's AddField then fails inside that caller's own try.
			/// </summary>
			public static IField XMLtoIField(XmlNode xmlField, IDomain aDomain, bool ForceNullable)
			{
				IField aField = new FieldClass();
				try
				{
					IFieldEdit fldEd = (IFieldEdit)aField;
					// Copy field properties...
					fldEd.Name = xmlField.Attributes.GetNamedItem("name").Value;
					fldEd.AliasName = xmlField.Attributes.GetNamedItem("aliasName").Value;
					fldEd.Type = (esriFieldType)Convert.ToInt32(xmlField.Attributes.GetNamedItem("esriFieldType").Value);
					fldEd.IsNullable = (ForceNullable) || Convert.ToBoolean(xmlField.Attributes.GetNamedItem("isNullable").Value);
					fldEd.Required = Convert.ToBoolean(xmlField.Attributes.GetNamedItem("required").Value);
					fldEd.Editable = Convert.ToBoolean(xmlField.Attributes.GetNamedItem("editable").Value);
					fldEd.Domain = aDomain;
					switch (fldEd.Type)
					{
						case(esriFieldType.esriFieldTypeSingle | esriFieldType.esriFieldTypeDouble):
							fldEd.Precision =  Convert.ToInt32(xmlField.Attributes.GetNamedItem("precision").Value);
							fldEd.Scale =  Convert.ToInt32(xmlField.Attributes.GetNamedItem("scale").Value);
							fldEd.DomainFixed =  Convert.ToBoolean(xmlField.Attributes.GetNamedItem("domainFixed").Value);
							 if (xmlField.Attributes.GetNamedItem("defaultValue").Value != "")
								fldEd.DefaultValue = Convert.ToDouble(xmlField.Attributes.GetNamedItem("defaultValue").Value);
							break;
				
						case(esriFieldType.esriFieldTypeSmallInteger):
							fldEd.Precision =  Convert.ToInt32(xmlField.Attributes.GetNamedItem("precision").Value);
							fldEd.DomainFixed =  Convert.ToBoolean(xmlField.Attributes.GetNamedItem("domainFixed").Value);
							 if (xmlField.Attributes.GetNamedItem("defaultValue").Value != "")
								fldEd.DefaultValue = Convert.ToInt32(xmlField.Attributes.GetNamedItem("defaultValue").Value);
							break;
				
						case(esriFieldType.esriFieldTypeString):
							fldEd.Length =  Convert.ToInt32(xmlField.Attributes.GetNamedItem("length").Value);
							fldEd.DomainFixed =  Convert.ToBoolean(xmlField.Attributes.GetNamedItem("domainFixed").Value);
							 if (xmlField.Attributes.GetNamedItem("defaultValue").Value != "")
							fldEd.DefaultValue = xmlField.Attributes.GetNamedItem("defaultValue").Value;
							break;
					}
					((IModelInfo)fldEd).ModelName = xmlField.Attributes.GetNamedItem("modelName").Value;

				}
				catch (System.Exception xcpt)
				{
					//Oops
					aField = null;
				}
				return aField;
			}

      public static FieldMap XMLtoFieldMap(XmlNode xmlField)
      {
        string sName = xmlField.Attributes.GetNamedItem("name").Value;
        string sAlias = xmlField.Attributes.GetNamedItem("aliasName").Value;
        string sModel = xmlField.Attributes.GetNamedItem("modelName").Value;
        esriFieldType eType = (esriFieldType)Convert.ToInt32(xmlField.Attributes.GetNamedItem("esriFieldType").Value);
        string sDomain = xmlField.Attributes.GetNamedItem("domain").Value;
        // The default stays as raw attribute text and is not converted to the field type.
        object oDefault = xmlField.Attributes.GetNamedItem("defaultValue").Value;
        return new FieldMap(sName, sAlias, sModel, eType, oDefault, sDomain);
      }
		}
		#endregion
		#endregion

        #region Schema Data
    	/// <summary>
    	/// These names drive GetTableName, OpenObjectClass and GetObjectClass. They must equal the
    	/// schema's table attributes for the workspace checks, and its name attributes for field
    	/// lookup.
    	/// </summary>
    	private const string TABLE_BUILDABLEAREA = "CVBO_BUILDABLE_AREA";
	    private const string TABLE_BUILDINGS = "CVBO_BUILDINGS";
	    private const string TABLE_LANDUSES = "CVBO_LANDUSES";
	    private const string TABLE_BUILDINGFOOTPRINTS = "CVBO_BUILDING_FOOTPRINTS";
	    private const string TABLE_DDDMODELS = "CVBO_DDDMODELS";
	    private const string TABLE_MIXEDUSEBUILDINGS = "CVBO_MIXEDUSEBLDGS";
        #endregion

	}
}
