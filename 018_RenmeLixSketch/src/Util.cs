/*
 * Static helpers for an ArcMap extension. They check names against a fixed set of forbidden
 * characters, find the map layer behind a table or feature class, and measure how far symbols
 * draw. They also build random default symbols, briefly flash a feature on screen, and convert
 * between geometry or field type enums and .NET types. StandardDialogs reopens a name dialog until
 * the name passes Style.IsValidName and is not already in the StyleCollection, and exports styles
 * to .s3s or .csv according to the chosen filter. ComboItem pairs a value with display text for
 * combo boxes and can select an entry by value. The only shared state is the lazily created Random
 * used for symbol colors.
 */
using System;
using System.IO;
using System.Text;
using System.Data;
using System.Windows.Forms;
using System.Drawing;
using System.Threading;
using System.Collections;
using ESRI.ArcGIS.esriSystem;
using ESRI.ArcGIS.Geometry;
using ESRI.ArcGIS.Display;
using ESRI.ArcGIS.Framework;
using ESRI.ArcGIS.ArcMapUI;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Editor;
using RenmeLix.Analysis;

namespace RenmeLix.Sketch
{
	#region Utility functions
	/// <summary>
	/// Abstract with only a protected constructor, so it cannot be instantiated directly and every
	/// member is used statically.
	/// </summary>
	public abstract class Util
	{
		protected Util() {}

		/// <summary>
		/// An empty string is valid because it contains none of the forbidden characters; a null
		/// name throws when IndexOfAny is called on it.
		/// </summary>
		public static bool IsValidName(string name)
		{
			if(name.IndexOfAny(InvalidNameChars) >= 0) {
				return false;
			}
			return true;
		}

		public static bool IsNullOrEmpty(string value)
		{
			return (value == null || value == "");
		}

		/// <summary>
		/// A fresh array is built on every get, so a caller that changes the returned array does
		/// not affect later checks.
		/// </summary>
		public static char[] InvalidNameChars {
			get {
				return new char[] {
					'"', ',', '\\', '*', '/', '\n', '\f', ':', '>', '<', '|'
				};
			}
		}

		/// <summary>
		/// Each character is followed by a space, so the result ends in a space, and newline and
		/// form feed are inserted raw rather than escaped.
		/// </summary>
		public static string InvalidNameCharsString {
			get {
				char[] chars = InvalidNameChars;
				StringBuilder sb = new StringBuilder();
				foreach(char c in chars) {
					sb.Append(c).Append(" ");
				}
				return sb.ToString();
			}
		}

		/// <summary>
		/// Maps are searched in index order and the first hit wins; null means no map holds a
		/// matching layer.
		/// </summary>
		public static ILayer FindLayer(IMxDocument doc, ITable cls)
		{
			for(int i=0; i<doc.Maps.Count; ++i) {
				ILayer l = FindLayer(doc.Maps[i], cls);
				if(l != null) {
					return l;
				}
			}
			return null;
		}

		public static ILayer FindLayer(IMap map, ITable cls)
		{
			// The IDataLayer UID limits the enumeration to data layers, and the true flag makes it
			// descend into group layers.
			IEnumLayer e = map.get_Layers(ArcID.MakeUID(ArcID.IDataLayer), true);
			ILayer l = e.Next();
			while(l!=null) {
				// The comparisons use object identity, not Equals. A match is either the layer
				// object itself being the given table, or a feature layer whose FeatureClass is
				// that same object.
				if((object)l == (object)cls) {
					return l;
				}
				else if(l is IFeatureLayer && (object)((IFeatureLayer)l).FeatureClass == (object)cls) {
					return l;
				}
				l = e.Next();
			}
			return null;
		}

		/// <summary>
		/// Returns the largest size or width a symbol draws with. Multi-layer symbols take the
		/// maximum over their layers recursively, and a layer that is not an ISymbol yields 0.0.
		/// The multi-layer tests come before the plain fill, line and marker tests, and
		/// ISimpleMarkerSymbol before IMarkerSymbol, so the more specific case is handled first.
		/// Example: a simple marker of size 5 with an outline of 1 gives 6.
		/// </summary>
		public static double GetSymbolPadding(ISymbol symbol)
		{
			if(symbol is IMultiLayerFillSymbol) {
				IMultiLayerFillSymbol s = (IMultiLayerFillSymbol) symbol;
				double maxp = 0;
				for(int i=0; i<s.LayerCount; ++i) {
					double p = GetSymbolPadding(s.get_Layer(i) as ISymbol);
					if(p > maxp) maxp = p;
				}
				return maxp;
			}
			if(symbol is IMultiLayerLineSymbol) {
				IMultiLayerLineSymbol s = (IMultiLayerLineSymbol) symbol;
				double maxp = 0;
				for(int i=0; i<s.LayerCount; ++i) {
					double p = GetSymbolPadding(s.get_Layer(i) as ISymbol);
					if(p > maxp) maxp = p;
				}
				return maxp;
			}
			if(symbol is IMultiLayerMarkerSymbol) {
				IMultiLayerMarkerSymbol s = (IMultiLayerMarkerSymbol) symbol;
				double maxp = 0;
				for(int i=0; i<s.LayerCount; ++i) {
					double p = GetSymbolPadding(s.get_Layer(i) as ISymbol);
					if(p > maxp) maxp = p;
				}
				return maxp;
			}
			if(symbol is IFillSymbol) {
				return ((IFillSymbol)symbol).Outline.Width;
			}
			if(symbol is ILineSymbol) {
				return ((ILineSymbol)symbol).Width;
			}
			if(symbol is ISimpleMarkerSymbol) {
				ISimpleMarkerSymbol sms = (ISimpleMarkerSymbol) symbol;
				if(sms.Outline) {
					return sms.Size + sms.OutlineSize;
				}
				return sms.Size;
			}
			if(symbol is IMarkerSymbol) {
				return ((IMarkerSymbol)symbol).Size;
			}
			return 0.0;
		}

		/// <summary>
		/// Points and multipoints get a size 5 marker with a size 1 outline, and polygons get a
		/// fill with a 1-wide outline. Polylines get a 3-wide line in the random color. Any other
		/// type returns null.
		/// </summary>
		public static ISymbol MakeSimpleSymbol(ecv_GeometryType shapeType)
		{
			RgbColor fill = new RgbColor();
			RgbColor line = new RgbColor();
			line.RGB = unchecked((int)0xff000000);
			if(_Rand == null) _Rand = new Random();
			// Random.Next treats its upper bound as exclusive, so the random color never reaches
			// 0xffffff; the next line then sets the high byte, as the outline value does.
			fill.RGB = _Rand.Next(0, 0xffffff);
			fill.RGB = fill.RGB | unchecked((int)0xff000000);
			if (shapeType == ecv_GeometryType.Point || shapeType == ecv_GeometryType.MultiPoint) {
				SimpleMarkerSymbolClass mar = new SimpleMarkerSymbolClass();
				mar.Color = fill;
				mar.Size = 5.0;
				mar.Outline = true;
				mar.OutlineSize = 1.0;
				mar.OutlineColor = line;
				return mar;
			}
			else if(shapeType == ecv_GeometryType.Polygon) {
				SimpleFillSymbolClass fill2 = new SimpleFillSymbolClass();
				SimpleLineSymbolClass ls = new SimpleLineSymbolClass();
				fill2.Color = fill;
				ls.Color = line;
				ls.Width = 1;
				fill2.Outline = ls;
				return fill2;
			}
			else if(shapeType == ecv_GeometryType.Polyline) {
				SimpleLineSymbolClass ls = new SimpleLineSymbolClass();
				ls.Width = 3;
				ls.Color = fill;
				return ls;
			}
			return null;
		}
	
		/// <summary>
		/// Created on first use and then reused, so back-to-back calls draw successive values from
		/// one generator.
		/// </summary>
		private static Random _Rand;

		/// <summary>
		/// Draws the feature's shape with a temporary symbol and holds it for delay milliseconds. A
		/// foreground partial refresh for that feature then removes it. Nothing is drawn when the
		/// shape, color or view is null. Geometry types other than the four handled still run
		/// StartDrawing and FinishDrawing with nothing drawn between.
		/// </summary>
		public static void FlashGeometry(IFeature feature, IColor color, int delay, IActiveView activeView)
		{
			IGeometry geometry = feature.ShapeCopy;
			if (geometry == null || color == null || activeView == null) return;

			IDisplay display = activeView.ScreenDisplay;
			// esriNoScreenCache draws to the window's device context rather than a display cache,
			// so the highlight shows at once and is not kept in a cache.
			display.StartDrawing(((IScreenDisplay) display).WindowDC, (short) ESRI.ArcGIS.Display.esriScreenCache.esriNoScreenCache);
			switch (geometry.GeometryType) 
			{
				case esriGeometryType.esriGeometryPolygon:
					SimpleFillSymbol s = new SimpleFillSymbol();
					s.Color = color;
					s.Style = esriSimpleFillStyle.esriSFSSolid;
					s.Color.Transparency = 255;
					ISymbol symbol = s as ISymbol;
					display.SetSymbol(symbol);
					display.DrawPolygon(geometry); 
					// Sleep blocks the calling thread for the full delay, so the caller waits
					// until the flash is over.
					System.Threading.Thread.Sleep(delay);
					activeView.PartialRefresh(esriViewDrawPhase.esriViewForeground,feature,null);
					break;
					
				case esriGeometryType.esriGeometryPolyline:
					SimpleLineSymbol line = new SimpleLineSymbol();
					line.Width = 4; 
					line.Color = color;
					symbol = line as ISymbol;
					display.SetSymbol(symbol);
					display.DrawPolyline(geometry); 
					System.Threading.Thread.Sleep(delay);
					activeView.PartialRefresh(esriViewDrawPhase.esriViewForeground,feature,null);
					break;
				
				case esriGeometryType.esriGeometryPoint:
					SimpleMarkerSymbol point = new SimpleMarkerSymbol();
					point.Style = esriSimpleMarkerStyle.esriSMSCircle; 					// for a point type circle
					point.Size = 12;
					point.Color = color;
					symbol = point as ISymbol;
					display.SetSymbol(symbol);
					display.DrawPoint (geometry);
					System.Threading.Thread.Sleep(delay);
					activeView.PartialRefresh(esriViewDrawPhase.esriViewForeground,feature,null);
					break;

				case esriGeometryType.esriGeometryMultipoint:
					SimpleMarkerSymbol multipoint = new SimpleMarkerSymbol();
					multipoint.Style = esriSimpleMarkerStyle.esriSMSCircle; 					// for a point type circle
					multipoint.Size = 12;
					multipoint.Color = color;
					symbol = multipoint as ISymbol;
					display.SetSymbol(symbol);
					display.DrawMultipoint (geometry);
					System.Threading.Thread.Sleep(delay);
					activeView.PartialRefresh(esriViewDrawPhase.esriViewForeground,feature,null);
					break;	
			}
			display.FinishDrawing ();
		}

		/// <summary>
		/// Maps the program's own geometry enum to the ArcObjects one; values not listed become
		/// esriGeometryAny.
		/// </summary>
		public static esriGeometryType GetGeometryType(ecv_GeometryType type)
		{
			switch(type) {
				case ecv_GeometryType.MultiPoint:
					return esriGeometryType.esriGeometryMultipoint;
				case ecv_GeometryType.Point:
					return esriGeometryType.esriGeometryPoint;
				case ecv_GeometryType.Polygon:
					return esriGeometryType.esriGeometryPolygon;
				case ecv_GeometryType.Polyline:
					return esriGeometryType.esriGeometryPolyline;
				default:
					return esriGeometryType.esriGeometryAny;
			}
		}
	
		/// <summary>
		/// A null layer or any layer that is not a feature layer yields esriGeometryAny, because
		/// the as cast gives null.
		/// </summary>
		public static esriGeometryType GetGeometryType(ILayer layer)
		{
			IFeatureLayer fl = layer as IFeatureLayer;
			if(fl != null) {					
				return fl.FeatureClass.ShapeType;				
			}			
			return esriGeometryType.esriGeometryAny;
		}

		/// <summary>
		/// The analysis layer is found by the id that ArcHelper.GetLayerId assigns to the map
		/// layer; a null analysis returns null without a lookup.
		/// </summary>
		public static ICVLayer GetCVLayer(ICVAnalysis analysis, IFeatureLayer layer)
		{
			if(analysis == null) {
				return null;
			}
			int id = ArcHelper.GetLayerId(layer);
			return analysis.Layers[id];
		}

		public static IColor RGBColor(int red, int green, int blue)
		{
			// A new color object is returned on every call, so callers can change it without
			// affecting other callers.
			IRgbColor rgb = new RgbColorClass();
			rgb.Red = red;
			rgb.Green = green;
			rgb.Blue = blue;
			return rgb;
		}

        /// <summary>
        /// Field types without a case, including Unknown, map to object.
        /// </summary>
        public static Type GetSystemType(FieldType type)
        {
            switch (type)
            {
                case FieldType.Double:
                    return typeof(double);
                case FieldType.Float:
                    return typeof(float);
                case FieldType.Integer:
                    return typeof(int);
                case FieldType.Short:
                    return typeof(short);
                case FieldType.String:
                    return typeof(string);
                case FieldType.Geometry:
                    return typeof(IGeometry);
                default:
                    return typeof(object);
            }
        }

		/// <summary>
		/// Object IDs and integers both map to int, and dates map to DateTime. Unlisted ArcObjects
		/// field types map to object.
		/// </summary>
		public static Type GetSystemType(esriFieldType type) 
		{
			switch(type) {
				case esriFieldType.esriFieldTypeDate:
					return typeof(DateTime);
				case esriFieldType.esriFieldTypeDouble:
					return typeof(double);
				case esriFieldType.esriFieldTypeInteger:
					return typeof(int);
				case esriFieldType.esriFieldTypeOID:
					return typeof(int);
				case esriFieldType.esriFieldTypeSingle:
					return typeof(float);
				case esriFieldType.esriFieldTypeSmallInteger:
					return typeof(short);
				case esriFieldType.esriFieldTypeString:
					return typeof(string);
				case esriFieldType.esriFieldTypeGeometry:
					return typeof(IGeometry);
				default:
					return typeof(object);
			}
		}

		/// <summary>
		/// Reverses the first GetSystemType for its six types. Any other type, DateTime included,
		/// gives FieldType.Unknown.
		/// </summary>
		public static FieldType GetFieldType(Type type)
		{
			FieldType fieldType = FieldType.Unknown;
			if(type == typeof(string)) {
				fieldType = FieldType.String;
			}
			else if(type == typeof(short)) {
				fieldType = FieldType.Short;
			}
			else if(type == typeof(int)) {
				fieldType = FieldType.Integer;
			}
			else if(type == typeof(IGeometry)) {
				fieldType = FieldType.Geometry;
			}
			else if(type == typeof(float)) {
				fieldType = FieldType.Float;
			}
			else if(type == typeof(double)) {
				fieldType = FieldType.Double;
			}
			return fieldType;
		}


		public static IGeometry CenterShape(IGeometry shape, double x, double y)
		{
			// The input shape is cloned and the clone is moved, so the caller's geometry is left
			// in place.
			IGeometry newShape = (IGeometry) ((IClone)shape).Clone();
			IPoint center = ((IArea)shape.Envelope).Centroid;
			((ITransform2D)newShape).Move(x-center.X, y-center.Y);
			return newShape;
		}

	}

	public abstract class StandardDialogs
	{		
		protected StandardDialogs() {}

		/// <summary>
		/// The dialog starts with a collection-approved variant of initialName. An invalid or
		/// duplicate entry shows a warning and reopens the dialog with the rejected name prefilled.
		/// </summary>
		public static string ChooseUniqueStyleName(IWin32Window owner, StyleCollection sets, string layerName, string initialName, bool allowCancel)
		{
			bool ok = false;
			string prompt = Resources.FormatString("msg_ExistingSetName", initialName, layerName);
			string title = Resources.GetString("title_ExistingStyleName");
			string name = sets.GetValidName(initialName);	
			while(!ok) {
				name = StyleNameDialog.Show(owner, prompt, title, name, new string[0], allowCancel);
				// An empty result means the user cancelled. When cancelling is not allowed, the
				// loop ends with GetValidName's suggestion, and that name is returned without the
				// validity and duplicate checks.
				if(name == "") {
					if(allowCancel) {					
						return null;
					}
					else {
						name = sets.GetValidName(initialName);
						ok = true;
						continue;
					}
				}

				if(!Style.IsValidName(name)) {
					MessageBox.Show(owner, 
					Resources.FormatString("msg_InvalidSetName", name), title, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
				}
				else if(sets.Contains(name)) {
					MessageBox.Show(owner, 
						Resources.FormatString("msg_ExistingSetName", name, layerName), title, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
				}
				else {
					ok = true;
				}
			}
			return name;
		}

		/// <summary>
		/// Offers the feature's non-null, non-blank string field values as suggestions, then loops
		/// like ChooseUniqueStyleName. Here an empty result always returns null.
		/// </summary>
		public static string ChooseStyleName(IWin32Window owner, StyleCollection sets, 
			string title, string layerName, string initialName, IRow feature)
		{
			bool ok = false;	
			ArrayList list = new ArrayList();
			string[] suggestions;
			string name = sets.GetValidName(initialName);
			string val;
			int i;

			// Any exception is swallowed, and the method then returns whatever name holds at that
			// moment.
			try {
				if(feature != null) {
					for(i=0; i<feature.Fields.FieldCount; ++i) {
						if(feature.Fields.get_Field(i).Type == esriFieldType.esriFieldTypeString) {
							if(!Convert.IsDBNull(feature.get_Value(i))) {
								val = Convert.ToString(feature.get_Value(i));								
								if(val.Trim() != "") {
									list.Add(val);
								}
							}
						}
					}
					suggestions = (string[]) list.ToArray(typeof(string));
				}
				else {
					suggestions = new string[0];
				}			
			
				while(!ok) {
					name = StyleNameDialog.Show(owner, Resources.GetString("msg_ChooseStyleName"), title, name, suggestions);
					if(name == "") {
						return null;
					}

					if(!Style.IsValidName(name)) {
						MessageBox.Show(owner, 
							Resources.FormatString("msg_InvalidSetName", name), title, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
					}
					else if(sets.Contains(name)) {
						MessageBox.Show(owner, 
							Resources.FormatString("msg_ExistingSetName", name, layerName), title, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
					}
					else {
						ok = true;
					}
				}
				return name;
			}
			catch(Exception) {
			}
			return name;
		}

		/// <summary>
		/// FilterIndex is 1-based, so 1 selects the style file format and 2 selects CSV.
		/// </summary>
		public static void ExportStyles(IWin32Window owner, StyleCollection styles)
		{
			SaveFileDialog dlg = new SaveFileDialog();
			dlg.Title = "Export Styles";
			dlg.Filter = "Scenario Style File (.s3s)|*.s3s|Comma-delimited Text File (.csv)|*.csv";
			dlg.OverwritePrompt = true;
			dlg.AddExtension = false;
			if(dlg.ShowDialog(owner) == DialogResult.OK) {
				try {	
					string filename = dlg.FileName;
					string ext = System.IO.Path.GetExtension(filename);
					
					// A file name with no extension gets the chosen format's extension appended. A
					// different existing extension, such as report.txt, is kept, and the file is
					// still written in the chosen format.
					if(dlg.FilterIndex == 1) {
						if(ext == ".") {
							filename += "s3s";
						}
						else if(ext == "") {
							filename += ".s3s";
						}
						StyleManager.ExportStyleFile(styles, filename);
					}
					else if(dlg.FilterIndex == 2) {
						if(ext == ".") {
							filename += "csv";
						}
						else if(ext == "") {
							filename += ".csv";
						}
						StyleManager.ExportCSV(styles, filename);
					}
				}
				catch(Exception ex) {
					MessageBox.Show(owner, string.Format("An error occured while exporting to {0}: {1}",
						dlg.FileName, ex.Message), "Export Styles", MessageBoxButtons.OK, MessageBoxIcon.Error);
				}
			}
			// Disposal runs whether the dialog was cancelled, the export succeeded, or an error
			// was shown.
			dlg.Dispose();
		}
		
		/// <summary>
		/// Loose value equality for mixed numeric and string values. The first of short, int,
		/// float, double and string found on either side, in that order, decides the type the other
		/// value is converted to. Example: Equal(3, "3") converts "3" to 3 and returns true, while
		/// Equal((short)3, 3.7) converts 3.7 to the short 4 and returns false.
		/// </summary>
		public static bool Equal(object a, object b)
		{
			try {
				if(a is short) {
					return a.Equals(Convert.ToInt16(b));
				}	
				if(b is short) {
					return b.Equals(Convert.ToInt16(a));
				}				
				if(a is int) {
					return a.Equals(Convert.ToInt32(b));
				}
				if(b is int) {
					return b.Equals(Convert.ToInt32(a));
				}
				if(a is float) {
					return a.Equals(Convert.ToSingle(b));
				}
				if(b is float) {
					return b.Equals(Convert.ToSingle(a));
				}
				if(a is double) {
					return a.Equals(Convert.ToDouble(b));
				}
				if(b is double) {
					return b.Equals(Convert.ToDouble(a));
				}
				if(a is string) {
					return a.Equals(Convert.ToString(b));
				}
				if(b is string) {
					return b.Equals(Convert.ToString(a));
				}
				// A failed conversion or a null a throws here, and the catch turns that into
				// false. Equal(null, null) is therefore false, while Equal(0, null) is true
				// because Convert.ToInt32(null) returns 0.
				return a.Equals(Convert.ChangeType(b, a.GetType()));
			}
			catch {				
				return false;
			}
		}
	}


    /// <summary>
    /// Holds a value with the text a ComboBox shows; ToString returns the text because the ComboBox
    /// displays items through ToString.
    /// </summary>
    public class ComboItem
    {
        private object _Value;
        private string _Text;

        public ComboItem(object value, string text) {
            _Value = value;
            _Text = text;
        }

        public object Value {
            get { return _Value; }
        }

        public override string ToString() {
            return _Text;
        }

        public string Text {
            get { return _Text; }
        }

        /// <summary>
        /// Selects the first item whose Value equals value, using Equals. A null Value matches only
        /// a null value, and a null item matches only a null value. When nothing matches, the
        /// selection is left unchanged and false is returned.
        /// </summary>
        public static bool SelectObject(ComboBox cbo, object value) {
            int index = 0;
            foreach(ComboItem item in cbo.Items) {
                if(item != null) {
                    if(item.Value == null) {
                        if(value == null) {
                            cbo.SelectedIndex = index;
                            return true;
                        }
                    }
                    else if(item.Value.Equals(value)) {
                        cbo.SelectedIndex = index;
                        return true;
                    }
                }
                else if((object)item == value) {
                    cbo.SelectedIndex = index;
                    return true;
                }
                // The index counts every item, null ones included, so it stays aligned with
                // SelectedIndex.
                index++;
            }
            return false;
        }
    }
    #endregion
}
