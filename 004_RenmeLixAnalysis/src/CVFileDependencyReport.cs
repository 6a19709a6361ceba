/*
 * Builds an HTML report of the files and folders that an analysis's layers read their data from,
 * plus a list of the layers that are invalid. MakeReport hands off to MakeFileReport, which walks
 * every layer and passes each valid, non-dynamic layer whose source lies outside the analysis
 * folder to a helper chosen by workspace type. Each helper returns paths, and a trailing backslash
 * marks a whole directory. The paths are de-duplicated, written into keyed slots of a FileReport
 * template, and saved as Report.htm. GetValue and GetDataTypeString format element values and
 * field types as display strings.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;

using Microsoft.VisualBasic;
using ESRI.ArcGIS.Geodatabase;
using RenmeLix.Utility;

namespace RenmeLix.Analysis
{
    internal class CVFileDependencyReport : CVReport
    {
        protected const string _sOrange = "\"#DE8055\""; // we use Chr(34) as quote marks because HTML requires quotes around this hex value
        /// <summary>
        /// Quoted like _sOrange so the value can go straight into an HTML attribute.
        /// </summary>
        protected const string _sGrey = "\"#D3D6D9\"";
        protected const string _sLightGrey = "\"#DDDDDD\"";
	
        public CVFileDependencyReport(ICVAnalysis analysis)
            : this(analysis, "")
        {

        }

        public CVFileDependencyReport(ICVAnalysis analysis, string name) : base(analysis, name, ecv_ReportType.FileDependency)
		{
		}

		/// <summary>
		/// The returned path is the saved Report.htm inside Folder.
		/// </summary>
		protected override string MakeReport(string Folder)
		{
            return MakeFileReport(Analysis, Folder);
		}
	
		/// <summary>
		/// Generate the report and return the path to the saved version of the report
		/// </summary>
		/// <param name="sFolder">The folder to use for the Report object</param>
		/// <returns>the path the saved report file</returns>
		private string MakeFileReport(ICVAnalysis Analysis, string sFolder)
		{
			
			// arrFiles keeps each path in its first-seen casing for display, while arrAllFiles
			// holds the lower-cased copies used for the duplicate check.
			var arrFiles = new ArrayList();
			var arrInvalidLayers = new ArrayList();
			ArrayList arrLayers = null;
			
			var arrAllFiles = new ArrayList(); // so we can eliminate duplicated file entries
			
			var rh = new FileReport(sFolder, "Report.htm");
			
			rh.AddMarkup("<title>" + _Name.ToHTML() + "</title>","doctitle");
			rh.AddText(Analysis.Name.ToHTML(), "AnalysisName");
			rh.AddText(Analysis.Path.ToHTML(), "AnalysisFolder");
			
			
			// move the title image into folder and refer to it that way
			if (GetField("TitleImage")!= "")
			{
				// CopyImage returns only the file name, so the image is referenced relative to the
				// report folder it was copied into.
				rh.AddImage(CopyImage(GetField("TitleImage"),sFolder), _Name, "ReportTitleImage");
			}
			else
			{
				rh.RemoveKey("ReportTitleImage");
			}

			
			foreach(ICVLayer Layer in Analysis.Layers )
			{
				if (!Layer.IsDynamic ) //dynamic layers have no source files
				{
					// Sources stored under the analysis folder itself are left out of the
					// dependency list.
					if (!Layer.SourcePath.StartsWith(Analysis.Path) )
					{ 
					if ( Layer.IsValid )
					{
						// Reset for each layer so that a workspace type with no case leaves null
						// rather than reusing the previous layer's list.
						arrLayers = null; //reset
						switch(Layer.SourceProps.WorkspaceProperties.Type)
						{
							case ecv_WorkspaceType.CAD:
								arrLayers = GetCADFiles(Layer);
								break;
							case ecv_WorkspaceType.Coverage: 
								arrLayers = GetCoverageFiles(Layer);
								break;
							case ecv_WorkspaceType.TIN:
								arrLayers = GetTINFiles(Layer);
								break;
							case ecv_WorkspaceType.Shapefile:
							
								arrLayers = GetShapefileFiles(Layer);
								break;
							case ecv_WorkspaceType.Raster:
							
								arrLayers = GetGridFiles(Layer);
								break;
							case ecv_WorkspaceType.PGDB:
								arrLayers = GetPGDBFiles(Layer);
								break;
							case ecv_WorkspaceType.FileGDB:
								arrLayers = GetFileGDBFiles(Layer);
								break;
							case ecv_WorkspaceType.PCCoverage:
								arrLayers = GetCoverageFiles(Layer, false);
								break;
							case ecv_WorkspaceType.Text:
								arrLayers = GetTextFiles(Layer);
								break;
						}

						if (arrLayers != null)
						{
							foreach(string str in arrLayers)
							{
								// The comparison is case-insensitive, so "C:\Data\a.shp" and
								// "c:\data\A.SHP" produce one row.
								if (!arrAllFiles.Contains(str.ToLower()))
								{
									arrFiles.Add(str);
									arrAllFiles.Add(str.ToLower());
								}
							}
						}
					}
					}
				
					// This check sits outside the path test, so an invalid layer is listed even
					// when its source is inside the analysis folder.
					if (!Layer.IsValid )// Invalid
					{
						arrInvalidLayers.Add(Layer.Name);
					}
				}
			}

			string sTable = "<table class=\"ReportBody\">" + System.Environment.NewLine;
			var oEnum = arrFiles.GetEnumerator();
			while (oEnum.MoveNext())
			{
				// Helpers end directory entries with a backslash, and those rows are worded as a
				// whole directory.
				if ( ((string) oEnum.Current).EndsWith("\\") )
				{
					sTable = sTable + "<tr><td>The entire directory: " + ((string) oEnum.Current).ToHTML() + "</td></tr>" + System.Environment.NewLine;
				}
				else
				{
					sTable = sTable + "<tr><td>" + ((string) oEnum.Current).ToHTML() + "</td></tr>" + System.Environment.NewLine;
				}
			}
			sTable = sTable + "</table>" + System.Environment.NewLine;

			rh.AddMarkup(sTable , "LayerFiles");
			

			if (arrInvalidLayers.Count > 0) // add invalid list if there are any 
			{
				rh.AddText(Analysis.Name.ToHTML(), "AnalysisName2");
				
				sTable = "<table class=\"ReportBody\">" + System.Environment.NewLine;
				oEnum = arrInvalidLayers.GetEnumerator();
				while (oEnum.MoveNext())
				{
					sTable = sTable + "<tr><td>" + ((string)oEnum.Current) + "</td></tr>" + System.Environment.NewLine;
				}
				sTable = sTable + "</table>";
				rh.AddMarkup(sTable, "InvalidLayerList");
			}
			else
			{
				// With no invalid layers, the whole "InvalidLayers" section is dropped from the
				// template.
				rh.RemoveKey("InvalidLayers");
			}

			// now save it to a specific folder
			rh.SaveReport();
			
			// Built from the same folder and file name that were given to FileReport.
			return System.IO.Path.Combine(sFolder, "Report.htm");
		}

		private ArrayList GetTextFiles(ICVLayer layer)
		{
			var arrFiles = new System.Collections.ArrayList();
			// Lists every file in SourcePath whose name starts with SourceName.
			arrFiles.AddRange(ListFiles(layer.SourcePath, layer.SourceName));
			return arrFiles;
		}

		private ArrayList GetCADFiles(ICVLayer layer)
		{
			var arrFiles = new ArrayList();
			string sName = layer.SourceName;
			string sFolder = layer.SourcePath;
			
			//strip off extension
			if(layer.SourceProps.ClassName.Length + 1 < sName.Length)
			{
				// Removes the class name and one separator character, so SourceName
				// "site.dwg:Point" with ClassName "Point" drops 6 characters and leaves
				// "site.dwg".
				sName = sName.Substring(0, sName.Length - (layer.SourceProps.ClassName.Length + 1));
			}
			arrFiles.Add(System.IO.Path.Combine(sFolder , sName));
			
			return arrFiles;
		}

		private ArrayList GetCoverageFiles(ICVLayer layer)
		{
		
			return GetCoverageFiles(layer, true);
		}

		/// <summary>
		/// With bIncludeInfo false (PC coverages), a feature class yields only its own folder and
		/// no shared info folder.
		/// </summary>
		private ArrayList GetCoverageFiles(ICVLayer layer, bool bIncludeInfo)
		{
			// sIncludeInfo allows this function to be used for PC Coverage sources
			var arrFiles = new ArrayList();
			var sFolder = layer.SourcePath;
			var sSource = layer.SourceName ;
			// The trailing backslash is added so that plain concatenation below forms valid
			// subfolder paths.
			if (! sFolder.EndsWith("\\") )
			{
				sFolder = sFolder + "\\";
			}
			switch(layer.SourceType)
			{
				case ecv_DatasetType.FeatureClass:
					
					//strip off extension
					sSource = sSource.Substring(0, sSource.Length - (layer.SourceProps.ClassName.Length + 1));
					// The coverage is a folder, so it is listed as a directory entry; other
					// dataset types fall through and return an empty list.
					arrFiles.Add(sFolder +  sSource + "\\");
					if (bIncludeInfo)
					{
						arrFiles.Add(sFolder + "info\\");
					}
					break;
				case ecv_DatasetType.TableClass:
				
					arrFiles.Add(sFolder + "info\\");
					break;
			}
			return arrFiles;

		}

		private ArrayList GetTINFiles(ICVLayer layer)
		{
			var arrFiles = new ArrayList();
			string sTIN = null;

			sTIN = System.IO.Path.Combine(layer.SourcePath, layer.SourceName);
			// A TIN is stored as a folder, so the entry gets a trailing backslash.
			arrFiles.Add(sTIN + "\\");
			return arrFiles;
		}

		private ArrayList GetFileGDBFiles(ICVLayer layer)
		{
			var arrFiles = new ArrayList();
			// A file geodatabase is a folder, so all of SourcePath is reported as one directory.
			arrFiles.Add(layer.SourcePath + "\\");
			return arrFiles;
		}

		private ArrayList GetShapefileFiles(ICVLayer layer)
		{
			var arrFiles = new ArrayList();
			string sShapefile = null;

			//first get the path up to and including the extension if raster
			sShapefile = System.IO.Path.Combine(layer.SourcePath, layer.SourceName);
			
			switch(layer.SourceType)
			{
				case ecv_DatasetType.FeatureClass:
				case ecv_DatasetType.TableClass:
					// The prefix match picks up every sidecar file, such as parcels.shp,
					// parcels.dbf and parcels.shx for SourceName "parcels", and also any other
					// file whose name begins with "parcels".
					arrFiles.AddRange(ListFiles(layer.SourcePath, layer.SourceName));
					break;
				case ecv_DatasetType.Raster:
				
					arrFiles.Add(sShapefile + layer.SourceName);
					break;
			}

			return arrFiles;
		}

		private ArrayList GetGridFiles(ICVLayer layer)
		{
			var arrFiles = new ArrayList();

			var sFolder = layer.SourcePath;
		
			// Info folder
			if (! sFolder.EndsWith("\\") )
			{
				sFolder = sFolder + "\\";
			}
			// A grid that exists as a single file is listed alone; otherwise it is treated as a
			// grid folder plus the workspace's info folder.
			if (System.IO.File.Exists(sFolder + layer.SourceName))
			{
				arrFiles.Add(sFolder + layer.SourceName);
			}
			else
			{
				arrFiles.Add(sFolder + layer.SourceName + "\\");
				arrFiles.Add(sFolder + "info\\");
			}

			return arrFiles;
		}



		private ArrayList GetPGDBFiles(ICVLayer layer)
		{
			var arrFiles = new ArrayList();

			// No trailing backslash is added, so the path appears as a single file row rather than
			// a directory.
			arrFiles.Add(layer.SourcePath);
            
			return arrFiles;
		}
        
		private ArrayList ListFiles(string sFolder, string sFilePrefix)
		{
			var oDir = new System.IO.DirectoryInfo(sFolder);
			var arrFiles = new ArrayList();
			// GetFiles throws if sFolder does not exist, and that exception reaches
			// MakeFileReport.
			var oEnum = oDir.GetFiles(sFilePrefix +"*").GetEnumerator();
			while (oEnum.MoveNext())
			{
				arrFiles.Add(((System.IO.FileInfo) oEnum.Current).FullName);
			}
			return arrFiles;
		}

		public override ICVReport Clone()
		{
			// The clone is built with the one-argument constructor, so it has an empty name rather
			// than this report's name.
			return new CVFileDependencyReport(this.Analysis);
		}




		protected string CopyImage(string sFromPath, string sToFolder)
		{
			// returns the name of the file in the to folder
			string sFileName = null;
			int iAt = 0;

			// strip off path
			iAt = sFromPath.LastIndexOf("\\");
			if (iAt >= 0)
			{
				sFileName = sFromPath.Substring(iAt + 1);
			}
			else
			{
				sFileName = sFromPath;
			}

			if (System.IO.File.Exists(sFromPath))
			{
				if (System.IO.Directory.Exists(sToFolder))
				{
					// Skipped when source and destination are the same file, compared
					// case-insensitively, because File.Copy onto itself fails.
					if (sFromPath.ToLower() != System.IO.Path.Combine(sToFolder, sFileName).ToLower())
					{
						System.IO.File.Copy(sFromPath, System.IO.Path.Combine(sToFolder, sFileName), true);
					}
				}
			}
			else
			{
				//try resources
				try
				{
					// When no file exists at sFromPath, the path is tried as a resource name; any
					// failure is swallowed and the bare file name is still returned.
					var bmp = CVResourceLoader.LoadBitmap(sFromPath);
					if (bmp != null)
					{
						bmp.Save(System.IO.Path.Combine(sToFolder, sFileName));
					}
				}
				catch (Exception)
				{
				}
			}
			return sFileName;
		}

		protected string GetValue(ICVElement Element, ICVScenario Scenario)
		{
			double fValue = 0.0;
			string sValue = null;

			if (Element.ComponentType == ecv_ComponentType.Assumption)
			{
				var asn = (ICVAssumption)Element;
				// Continuous assumptions are rounded and formatted with digit grouping, for
				// example a rounded 1234.5 with Decimals 2 becomes "1,234.50". Discrete ranges
				// return the stored string.
				if (asn.Range.Type == ecv_RangeType.Continuous)
				{
					fValue = asn.GetValue(Scenario).AsNumber();
					fValue = CVMath.Round(fValue, asn.Decimals);

					// A negative Decimals is passed to CVMath.Round as given, but FormatNumber is
					// called with zero digits after the decimal point.
					if (asn.Decimals < 0)
					{
						sValue = Strings.FormatNumber(fValue, 0, TriState.True, TriState.False, TriState.True);
					}
					else
					{
						sValue = Strings.FormatNumber(fValue, asn.Decimals, TriState.True, TriState.False, TriState.True);
					}
				}
				else
				{
					sValue = asn.GetValue(Scenario).AsString();
				}
			}
			else if (Element.ComponentType == ecv_ComponentType.Indicator)
			{
				var ind = (ICVIndicator)Element;
				sValue = ind.GetValue(Scenario).AsString();
				// Indicator values come back as strings and are reformatted only when numeric;
				// anything else is returned unchanged.
				if (Information.IsNumeric(sValue))
				{
					fValue = double.Parse(sValue);
					fValue = CVMath.Round(fValue, ind.Decimals);
					if (ind.Decimals < 0)
					{
						sValue = Strings.FormatNumber(fValue, 0, TriState.True, TriState.False, TriState.True);
					}
					else
					{
						sValue = Strings.FormatNumber(fValue, ind.Decimals, TriState.True, TriState.False, TriState.True);
					}
				}
			}
			else
			{
				// Other component types produce an empty string, not null.
				sValue = "";
			}
			return sValue;
		}
		protected string GetDataTypeString(ICVAttribute attr)
		{
			// Boolean attributes are reported as yes/no whatever their underlying field type.
			if (attr.IsBoolean)
			{
				return CVResourceLoader.LoadString("str_yesno");
			}
			else
			{
				return GetDataTypeString(attr.FieldProps.DataType);
			}
		}

		protected string GetDataTypeString(ecv_FieldType type)
		{
			switch (type)
			{
				case ecv_FieldType.Blob:
					return CVResourceLoader.LoadString("str_blob");
				case ecv_FieldType.Date:
					return CVResourceLoader.LoadString("str_date");
				case ecv_FieldType.Double:
					return CVResourceLoader.LoadString("str_double");
				case ecv_FieldType.Geometry:
					return CVResourceLoader.LoadString("str_geometry");
				case ecv_FieldType.Integer:
					return CVResourceLoader.LoadString("str_integer");
				case ecv_FieldType.OID:
					return CVResourceLoader.LoadString("str_oid");
				case ecv_FieldType.Single:
					return CVResourceLoader.LoadString("str_single");
				case ecv_FieldType.SmallInteger:
					return CVResourceLoader.LoadString("str_smallinteger");
				case ecv_FieldType.String:
					return CVResourceLoader.LoadString("str_string");

			}

			// Field types not listed above return null.
			return null;
		}
	}
}
