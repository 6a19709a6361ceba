/*
 * Writes each chosen scenario to one .kmz archive. Export writes doc.kml into memory through the
 * shared _Xml writer, walking the node tree, then the charts, for every scenario. The Write
 * methods emit KML elements at the writer's current position, so they are valid only inside
 * Export's using block. While they run, they fill _Files with the PNG images and model bytes that
 * the document links to. Once the writer is closed, Export zips doc.kml and every _Files entry
 * into the target file. All geometry is projected to WGS 1984 first, so KML coordinates are
 * longitude and latitude in degrees.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Drawing.Imaging;
using System.Globalization;
using System.IO;
using System.IO.Compression;
using System.Text;
using System.Xml;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Display;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Geometry;
using RenmeLix.Analysis;

namespace RenmeLix.KmlExport
{
	/// <summary>
	/// Writes the .kmz of a KmlExportSettings: doc.kml with a folder per chosen scenario, in it a
	/// folder per chosen layer (geometry, extruded polygons, 3D models or an image of the layer) and
	/// the chosen charts as images, all in geographic coordinates (WGS 1984), with the images and
	/// models beside it in the zip.
	/// </summary>
	public class KmlExporter
	{
		/// <summary>Larger layer images can't be drawn in memory.</summary>
		public const int MAX_IMAGE_PIXELS = 25000000;
		/// <summary>
		/// The KML 2.2 namespace; the root element is written in it, so every child element
		/// inherits it.
		/// </summary>
		private const string KML_NS = "http://www.opengis.net/kml/2.2";
		/// <summary>
		/// The field that WriteFeatures reads for a feature's TimeStamp when the node uses
		/// TimeScope.
		/// </summary>
		private const string TS_BUILD_DATE = "TS_BUILD_DATE";
		/// <summary>
		/// The pixel size each chart is captured at, once per scenario.
		/// </summary>
		private const int CHART_WIDTH = 400;
		private const int CHART_HEIGHT = 300;

		private KmlExportSettings _Settings;
		/// <summary>
		/// The WGS 1984 geographic system that every shape and extent is projected into before its
		/// coordinates are written.
		/// </summary>
		private ISpatialReference _Geographic;
		private XmlWriter _Xml;
		// zip entry name -> bytes of the images and models the document names
		private Hashtable _Files = new Hashtable();
		// model file -> its zip entry name
		private Hashtable _Models = new Hashtable();

		public KmlExporter(KmlExportSettings settings)
		{
			_Settings = settings;
			// Created once per exporter and shared by every Project call.
			_Geographic = new SpatialReferenceEnvironmentClass().CreateGeographicCoordinateSystem((int)esriSRGeoCSType.esriSRGeoCS_WGS1984);
		}

		/// <summary>
		/// The image size of a layer at its own resolution: a raster's columns and rows, else the
		/// size the node holds.
		/// </summary>
		public static Size GetLayerImageSize(KmlExportNode node)
		{
			// A layer that is not a raster, or a raster without raster properties, falls back to
			// the node's stored ImageSize.
			IRasterLayer raster = node.Layer.GetArcLayer("") as IRasterLayer;
			IRasterProps props = raster == null ? null : raster.Raster as IRasterProps;
			if (props != null)
				return new Size(props.Width, props.Height);
			return node.ImageSize;
		}

		public void Export()
		{
			// The KML is built in memory first, so the zip is created only after the whole
			// document has been written without error.
			MemoryStream kml = new MemoryStream();
			XmlWriterSettings xs = new XmlWriterSettings();
			xs.Indent = true;
			// UTF-8 without a byte-order mark, matching the encoding the KML declaration states.
			xs.Encoding = new UTF8Encoding(false);
			// Disposing the writer closes every open element and flushes it into kml, which must
			// happen before kml.ToArray below.
			using (_Xml = XmlWriter.Create(kml, xs))
			{
				_Xml.WriteStartElement("kml", KML_NS);
				_Xml.WriteStartElement("Document");
				_Xml.WriteElementString("name", _Settings.Analysis.Name);
				foreach (ICVScenario scenario in _Settings.Scenarios)
				{
					_Xml.WriteStartElement("Folder");
					_Xml.WriteElementString("name", scenario.Name);
					// Layers come before charts, so a scenario folder lists its layer folders
					// first and its chart overlays last.
					WriteNodes(_Settings.Nodes, scenario);
					foreach (ICVChart chart in _Settings.Charts)
					{
						WriteChart(chart, scenario);
					}
					_Xml.WriteEndElement();
				}
				_Xml.WriteEndElement();
				_Xml.WriteEndElement();
			}

			// FileMode.Create replaces any existing file of that name.
			using (FileStream file = new FileStream(_Settings.FileName, FileMode.Create))
			using (ZipArchive zip = new ZipArchive(file, ZipArchiveMode.Create))
			{
				// doc.kml is the first entry, ahead of the images and models it links to by their
				// entry names.
				AddEntry(zip, "doc.kml", kml.ToArray());
				foreach (DictionaryEntry entry in _Files)
				{
					AddEntry(zip, (string)entry.Key, (byte[])entry.Value);
				}
			}
		}

		private static void AddEntry(ZipArchive zip, string name, byte[] data)
		{
			using (Stream s = zip.CreateEntry(name).Open())
			{
				s.Write(data, 0, data.Length);
			}
		}

		/// <summary>A group node becomes a folder of its members; only leaves marked for export are written.</summary>
		private void WriteNodes(KmlExportNodeCollection nodes, ICVScenario scenario)
		{
			foreach (KmlExportNode node in nodes)
			{
				// Any node with children counts as a group, even if it is itself marked for
				// export; only childless nodes are exported.
				if (node.Nodes.Count > 0)
				{
					_Xml.WriteStartElement("Folder");
					_Xml.WriteElementString("name", node.Name);
					WriteNodes(node.Nodes, scenario);
					_Xml.WriteEndElement();
				}
				else if (node.Export && node.Layer != null)
				{
					_Xml.WriteStartElement("Folder");
					_Xml.WriteElementString("name", node.Name);
					// The ArcGIS layer for this scenario, so each scenario folder shows that
					// scenario's data.
					object layer = node.Layer.GetArcLayer(scenario.Name);
					// Image mode draws any layer to a picture; the other modes only apply to
					// feature layers, and any other layer leaves an empty folder.
					if (node.Mode == ExportMode.Image)
						WriteImage(node, (ILayer)layer, scenario);
					else if (layer is IFeatureLayer)
						WriteFeatures(node, (IFeatureLayer)layer);
					_Xml.WriteEndElement();
				}
			}
		}

		private void WriteFeatures(KmlExportNode node, IFeatureLayer layer)
		{
			IFeatureClass fc = layer.FeatureClass;
			// Used when a feature's shape carries no spatial reference, so Project knows what it
			// is projecting from.
			ISpatialReference sr = ((IGeoDataset)fc).SpatialReference;
			IFeatureRenderer renderer = layer is IGeoFeatureLayer ? ((IGeoFeatureLayer)layer).Renderer : null;
			// -1 turns timestamps off, both when TimeScope is unused and when the field is not
			// found.
			int tsField = node.UseTimeScope ? fc.FindField(TS_BUILD_DATE) : -1;
			// Counts the placemarks written so far; WriteModel uses it to rotate through the
			// node's model files.
			int count = 0;

			// A null filter returns every feature, and a non-recycling cursor hands out a separate
			// object for each feature.
			IFeatureCursor cursor = layer.Search(null, false);
			for (IFeature feature = cursor.NextFeature(); feature != null; feature = cursor.NextFeature())
			{
				// ShapeCopy is a copy of the shape, so projecting it does not change the feature's
				// stored geometry.
				IGeometry shape = feature.ShapeCopy;
				// Empty or missing shapes are skipped and are not counted.
				if (shape == null || shape.IsEmpty)
					continue;
				if (shape.SpatialReference == null)
					shape.SpatialReference = sr;
				shape.Project(_Geographic);

				_Xml.WriteStartElement("Placemark");
				_Xml.WriteElementString("name", feature.OID.ToString());
				// Only positive numbers are treated as dates; null and zero give no TimeStamp.
				if (tsField >= 0 && !Convert.IsDBNull(feature.get_Value(tsField)) && Convert.ToDouble(feature.get_Value(tsField)) > 0)
				{
					_Xml.WriteStartElement("TimeStamp");
					// The value is cut to an integer year and padded to four digits, e.g. 1995.7
					// gives "1995" and 850 gives "0850".
					_Xml.WriteElementString("when", ((int)Convert.ToDouble(feature.get_Value(tsField))).ToString("0000"));
					_Xml.WriteEndElement();
				}
				ISymbol symbol = node.UseSymbol ? GetFeatureSymbol(renderer, feature) : null;
				WriteStyle(node, symbol, renderer, feature);

				// A model needs a point; non-point shapes in Models mode fall through to plain
				// geometry.
				if (node.Mode == ExportMode.Models && shape is IPoint)
					WriteModel(node, (IPoint)shape, feature, count);
				else if (node.Mode == ExportMode.Extrude)
					WriteGeometry(shape, GetExtrudeHeight(node, feature));
				else
					WriteGeometry(shape, 0);
				_Xml.WriteEndElement();
				count++;
			}
		}

		/// <summary>The symbol the layer's renderer draws the feature with; null when there is none.</summary>
		private static ISymbol GetFeatureSymbol(IFeatureRenderer renderer, IFeature feature)
		{
			// Proportional renderers give their smallest symbol; WriteStyle scales its icon
			// instead.
			if (renderer is ISimpleRenderer)
				return ((ISimpleRenderer)renderer).Symbol;
			if (renderer is IProportionalSymbolRenderer)
				return ((IProportionalSymbolRenderer)renderer).MinSymbol;
			if (renderer is IUniqueValueRenderer)
			{
				IUniqueValueRenderer u = (IUniqueValueRenderer)renderer;
				// Unique values are compared as strings against the renderer's values, using only
				// its first field.
				string value = Convert.ToString(GetValue(feature, u.get_Field(0)));
				for (int i = 0; i < u.ValueCount; i++)
				{
					if (u.get_Value(i) == value)
						return u.get_Symbol(value);
				}
				return u.UseDefaultSymbol ? u.DefaultSymbol : null;
			}
			if (renderer is IClassBreaksRenderer)
			{
				IClassBreaksRenderer c = (IClassBreaksRenderer)renderer;
				double value = Convert.ToDouble(GetValue(feature, c.Field));
				// The first break the value is at or below picks the class, e.g. breaks 10 and 20
				// with a value of 15 give class 1; values above the last break get no symbol, so
				// the node's colour is used.
				for (int i = 0; i < c.BreakCount; i++)
				{
					if (value <= c.get_Break(i))
						return c.get_Symbol(i);
				}
			}
			return null;
		}

		private static object GetValue(IFeature feature, string field)
		{
			// A missing field gives null instead of an error.
			int index = feature.Fields.FindField(field);
			return index < 0 ? null : feature.get_Value(index);
		}

		/// <summary>
		/// The symbol's colour when it can be exported, else the node's own colour and width. A
		/// proportional symbol's marker grows with the feature's bucket of its value.
		/// </summary>
		private void WriteStyle(KmlExportNode node, ISymbol symbol, IFeatureRenderer renderer, IFeature feature)
		{
			Color color = node.Color;
			double width = node.Width;
			// GetExportableSymbol turns a symbol without a colour into null, so symColor is null
			// for both no symbol and an unusable one.
			IColor symColor = GEUtil.GetSymbolColor(GEUtil.GetExportableSymbol(symbol));
			if (symColor != null)
			{
				color = ColorTranslator.FromWin32(symColor.RGB);
				// A line symbol's width replaces the node's width only when its colour was used as
				// well.
				if (symbol is ILineSymbol)
					width = ((ILineSymbol)symbol).Width;
			}
			// KML colours are alpha, blue, green, red in hex, e.g. opaque pure red (A=255, R=255)
			// becomes "ff0000ff".
			string kmlColor = String.Format("{0:x2}{1:x2}{2:x2}{3:x2}", color.A, color.B, color.G, color.R);

			_Xml.WriteStartElement("Style");
			_Xml.WriteStartElement("IconStyle");
			_Xml.WriteElementString("color", kmlColor);
			if (renderer is IProportionalSymbolRenderer && node.ProprtionalSymbolBuckets > 0)
			{
				IProportionalSymbolRenderer p = (IProportionalSymbolRenderer)renderer;
				double range = p.MaxDataValue - p.MinDataValue;
				double value = Convert.ToDouble(GetValue(feature, p.Field));
				// The value's place in the data range is split into equal buckets, with the top
				// value held in the last one. For example, with 5 buckets, min 0 and max 100, a
				// value of 30 gives floor(1.5)=1 and 100 gives min(4,5)=4. A range of zero or less
				// puts everything in bucket 0.
				int bucket = range <= 0 ? 0 : (int)Math.Min(node.ProprtionalSymbolBuckets - 1, Math.Floor((value - p.MinDataValue) / range * node.ProprtionalSymbolBuckets));
				// Scales run from 1.0 for bucket 0 towards 3.0, e.g. bucket 4 of 5 gives 1 + 8/5 =
				// 2.8.
				_Xml.WriteElementString("scale", Num(1.0 + 2.0 * bucket / node.ProprtionalSymbolBuckets));
			}
			_Xml.WriteEndElement();
			_Xml.WriteStartElement("LineStyle");
			_Xml.WriteElementString("color", kmlColor);
			_Xml.WriteElementString("width", Num(width));
			_Xml.WriteEndElement();
			_Xml.WriteStartElement("PolyStyle");
			_Xml.WriteElementString("color", kmlColor);
			_Xml.WriteEndElement();
			_Xml.WriteEndElement();
		}

		private static double GetExtrudeHeight(KmlExportNode node, IFeature feature)
		{
			if (node.Extrude == ExtrudeMode.Field && node.ExtrudeField != null)
			{
				object value = GetValue(feature, node.ExtrudeField.FieldName);
				// A missing or null field gives 0, and WriteGeometry leaves a height of 0 flat.
				return value == null || Convert.IsDBNull(value) ? 0 : Convert.ToDouble(value);
			}
			// Used for the fixed-height mode and when Field mode has no field chosen.
			return node.ExtrudeHeight;
		}

		/// <summary>
		/// Points, lines and polygons as KML geometry; several parts go in a MultiGeometry. A height
		/// above zero extrudes from the ground to that height.
		/// </summary>
		private void WriteGeometry(IGeometry shape, double height)
		{
			ArrayList parts = new ArrayList();
			if (shape is IPoint)
			{
				parts.Add(new IPoint[] { (IPoint)shape });
			}
			else if (shape is IPolygon)
			{
				// A polygon's parts are lists of rings grouped by GetPolygons, not point arrays;
				// the write loop below casts them differently.
				parts = GetPolygons((IGeometryCollection)shape);
			}
			else if (shape is IGeometryCollection)
			{
				IGeometryCollection col = (IGeometryCollection)shape;
				for (int i = 0; i < col.GeometryCount; i++)
				{
					parts.Add(GetPoints(col.get_Geometry(i)));
				}
			}

			// A single part is written bare; only two or more are wrapped in a MultiGeometry.
			if (parts.Count > 1)
				_Xml.WriteStartElement("MultiGeometry");
			foreach (object part in parts)
			{
				if (shape is IPolygon)
				{
					ArrayList rings = (ArrayList)part;
					_Xml.WriteStartElement("Polygon");
					WriteHeight(height);
					for (int i = 0; i < rings.Count; i++)
					{
						// The first ring of each group is the boundary, and any after it are
						// holes.
						_Xml.WriteStartElement(i == 0 ? "outerBoundaryIs" : "innerBoundaryIs");
						_Xml.WriteStartElement("LinearRing");
						WriteCoordinates((IPoint[])rings[i], height);
						_Xml.WriteEndElement();
						_Xml.WriteEndElement();
					}
					_Xml.WriteEndElement();
				}
				else
				{
					_Xml.WriteStartElement(shape is IPolyline ? "LineString" : "Point");
					WriteHeight(height);
					WriteCoordinates((IPoint[])part, height);
					_Xml.WriteEndElement();
				}
			}
			if (parts.Count > 1)
				_Xml.WriteEndElement();
		}

		private void WriteHeight(double height)
		{
			// At zero or below, no extrude or altitude mode is written and the coordinates stay
			// two-dimensional.
			if (height > 0)
			{
				_Xml.WriteElementString("extrude", "1");
				_Xml.WriteElementString("altitudeMode", "relativeToGround");
			}
		}

		/// <summary>
		/// The rings of a polygon grouped as KML polygons: an exterior ring (clockwise, as the
		/// geodatabase keeps it) starts one, the counter-clockwise rings after it are its holes.
		/// </summary>
		private static ArrayList GetPolygons(IGeometryCollection rings)
		{
			ArrayList polygons = new ArrayList();
			for (int i = 0; i < rings.GeometryCount; i++)
			{
				IPoint[] ring = GetPoints(rings.get_Geometry(i));
				double area = 0;
				// Sums x*y' - x'*y over consecutive point pairs; only the sign of the result is
				// used, as the ring's direction.
				for (int k = 0; k + 1 < ring.Length; k++)
				{
					area += ring[k].X * ring[k + 1].Y - ring[k + 1].X * ring[k].Y;
				}
				// A negative sum (clockwise) starts a new polygon; the first ring always starts
				// one, even if it is counter-clockwise.
				if (area < 0 || polygons.Count == 0)
					polygons.Add(new ArrayList());
				((ArrayList)polygons[polygons.Count - 1]).Add(ring);
			}
			return polygons;
		}

		private static IPoint[] GetPoints(IGeometry part)
		{
			if (part is IPoint)
				return new IPoint[] { (IPoint)part };
			IPointCollection points = (IPointCollection)part;
			IPoint[] result = new IPoint[points.PointCount];
			for (int i = 0; i < result.Length; i++)
			{
				result[i] = points.get_Point(i);
			}
			return result;
		}

		/// <summary>
		/// Points are written as x,y or x,y,height, separated by spaces; the same height is used
		/// for every vertex.
		/// </summary>
		private void WriteCoordinates(IPoint[] points, double height)
		{
			StringBuilder sb = new StringBuilder();
			foreach (IPoint pt in points)
			{
				if (sb.Length > 0)
					sb.Append(' ');
				sb.Append(Num(pt.X)).Append(',').Append(Num(pt.Y));
				if (height > 0)
					sb.Append(',').Append(Num(height));
			}
			_Xml.WriteElementString("coordinates", sb.ToString());
		}

		private static string Num(double value)
		{
			// Invariant culture keeps '.' as the decimal point on any locale, and up to nine
			// decimals are kept without trailing zeros, e.g. 2.0 gives "2" and 1.25 gives "1.25".
			return value.ToString("0.#########", CultureInfo.InvariantCulture);
		}

		/// <summary>
		/// A 3D model at the point: the model named in the feature's model field, or the node's
		/// model files taken in turn; turned by the orientation field or the node's orientation.
		/// </summary>
		private void WriteModel(KmlExportNode node, IPoint point, IFeature feature, int index)
		{
			string modelFile = null;
			if (node.UseModelField && node.ModelField != null)
				modelFile = Convert.ToString(GetValue(feature, node.ModelField.FieldName));
			else if (node.ModelFiles.Count > 0)
				modelFile = node.ModelFiles[index % node.ModelFiles.Count];
			double heading = node.Orientation;
			if (node.UseOrientField && node.OrientField != null)
				heading = Convert.ToDouble(GetValue(feature, node.OrientField.FieldName));

			_Xml.WriteStartElement("Model");
			_Xml.WriteElementString("altitudeMode", "clampToGround");
			_Xml.WriteStartElement("Location");
			_Xml.WriteElementString("longitude", Num(point.X));
			_Xml.WriteElementString("latitude", Num(point.Y));
			_Xml.WriteEndElement();
			_Xml.WriteStartElement("Orientation");
			_Xml.WriteElementString("heading", Num(heading));
			_Xml.WriteEndElement();
			// With no model file, the Model still gets its location and heading but no link.
			if (!String.IsNullOrEmpty(modelFile))
			{
				_Xml.WriteStartElement("Link");
				_Xml.WriteElementString("href", GetModelEntry(modelFile));
				_Xml.WriteEndElement();
			}
			_Xml.WriteEndElement();
		}

		private string GetModelEntry(string modelFile)
		{
			if (!_Models.Contains(modelFile))
			{
				// The entry name is taken from after the last backslash, slash or zip separator,
				// e.g. "C:\m\a.kmz|models/house.dae" gives "house.dae".
				string name = modelFile.Substring(modelFile.LastIndexOfAny(new char[] { '\\', '/', GEUtil.ZIP_ENTRY_SEPARATOR }) + 1);
				// The running count prefix keeps two models with the same file name apart, e.g.
				// "models/0_house.dae".
				string entry = "models/" + _Models.Count + "_" + name;
				_Files[entry] = GEUtil.ReadModelFile(modelFile);
				_Models[modelFile] = entry;
			}
			return (string)_Models[modelFile];
		}

		/// <summary>
		/// The layer drawn over its extent into a PNG laid on the ground (a raster, which has
		/// nothing to draw here, gives a clear image of its size).
		/// </summary>
		private void WriteImage(KmlExportNode node, ILayer layer, ICVScenario scenario)
		{
			Size size = node.UseRasterResoltion ? GetLayerImageSize(node) : node.ImageSize;
			// The product is taken as a long so large sizes can't overflow; 5000x5000 passes, but
			// 6000x5000 (30,000,000) throws, as do zero or negative sides. KmlExportCmd.Export
			// catches this and shows a message.
			if ((long)size.Width * size.Height > MAX_IMAGE_PIXELS || size.Width <= 0 || size.Height <= 0)
				throw new ImageTooLargeException();

			IGeoDataset dataset = layer as IGeoDataset;
			IEnvelope extent = dataset.Extent;
			// _Files only grows, so its count gives each image a new name.
			string entry = "images/" + _Files.Count + ".png";
			using (Bitmap bmp = new Bitmap(size.Width, size.Height))
			{
				using (Graphics g = Graphics.FromImage(bmp))
				{
					if (layer is IFeatureLayer)
						DrawFeatures(g, node, (IFeatureLayer)layer, extent, size);
				}
				using (MemoryStream png = new MemoryStream())
				{
					bmp.Save(png, ImageFormat.Png);
					_Files[entry] = png.ToArray();
				}
			}

			// A copy of the extent is projected, so the layer's own extent is left unchanged.
			IEnvelope box = new EnvelopeClass();
			box.PutCoords(extent.XMin, extent.YMin, extent.XMax, extent.YMax);
			// The dataset's reference is used when the extent carries none, so Project has a
			// source system.
			box.SpatialReference = extent.SpatialReference == null ? dataset.SpatialReference : extent.SpatialReference;
			box.Project(_Geographic);
			_Xml.WriteStartElement("GroundOverlay");
			_Xml.WriteElementString("name", node.Name);
			_Xml.WriteStartElement("Icon");
			_Xml.WriteElementString("href", entry);
			_Xml.WriteEndElement();
			_Xml.WriteStartElement("LatLonBox");
			_Xml.WriteElementString("north", Num(box.YMax));
			_Xml.WriteElementString("south", Num(box.YMin));
			_Xml.WriteElementString("east", Num(box.XMax));
			_Xml.WriteElementString("west", Num(box.XMin));
			_Xml.WriteEndElement();
			_Xml.WriteEndElement();
		}

		private static void DrawFeatures(Graphics g, KmlExportNode node, IFeatureLayer layer, IEnvelope extent, Size size)
		{
			IFeatureRenderer renderer = layer is IGeoFeatureLayer ? ((IGeoFeatureLayer)layer).Renderer : null;
			// Pixels per map unit, e.g. an extent 1000 wide drawn 500 pixels wide gives 0.5.
			double sx = size.Width / extent.Width, sy = size.Height / extent.Height;
			IFeatureCursor cursor = layer.Search(null, false);
			for (IFeature feature = cursor.NextFeature(); feature != null; feature = cursor.NextFeature())
			{
				// Shapes stay in the layer's own coordinates, matching the unprojected extent they
				// are scaled against.
				IGeometry shape = feature.Shape;
				if (shape == null || shape.IsEmpty)
					continue;
				IColor symColor = GEUtil.GetSymbolColor(GEUtil.GetExportableSymbol(node.UseSymbol ? GetFeatureSymbol(renderer, feature) : null));
				Color color = symColor == null ? node.Color : ColorTranslator.FromWin32(symColor.RGB);
				ArrayList parts = new ArrayList();
				if (shape is IGeometryCollection)
				{
					for (int i = 0; i < ((IGeometryCollection)shape).GeometryCount; i++)
						parts.Add(GetPoints(((IGeometryCollection)shape).get_Geometry(i)));
				}
				else
				{
					parts.Add(GetPoints(shape));
				}
				foreach (IPoint[] part in parts)
				{
					PointF[] pts = new PointF[part.Length];
					for (int i = 0; i < part.Length; i++)
						pts[i] = new PointF((float)((part[i].X - extent.XMin) * sx), (float)((extent.YMax - part[i].Y) * sy));
					using (SolidBrush brush = new SolidBrush(color))
					using (Pen pen = new Pen(color, node.Width))
					{
						if (shape is IPolygon)
							g.FillPolygon(brush, pts);
						else if (shape is IPolyline)
							g.DrawLines(pen, pts);
						else
							foreach (PointF p in pts)
								g.FillRectangle(brush, p.X - 2, p.Y - 2, 5, 5);
					}
				}
			}
		}

		private void WriteChart(ICVChart chart, ICVScenario scenario)
		{
			CVChartCapturer capturer = new CVChartCapturer(chart);
			// Named from the file count before the image is added, like layer images.
			string entry = "images/" + _Files.Count + ".png";
			using (Bitmap bmp = capturer.GetBitmap(ecv_ChartMode.Scenario, new object[] { scenario }, CHART_WIDTH, CHART_HEIGHT))
			using (MemoryStream png = new MemoryStream())
			{
				bmp.Save(png, ImageFormat.Png);
				_Files[entry] = png.ToArray();
			}
			capturer.Dispose();

			_Xml.WriteStartElement("ScreenOverlay");
			_Xml.WriteElementString("name", chart.Name);
			_Xml.WriteStartElement("Icon");
			_Xml.WriteElementString("href", entry);
			_Xml.WriteEndElement();
			// Pins the chart's top-left corner to the screen's top-left corner.
			WriteXY("overlayXY", 0, 1, "fraction");
			WriteXY("screenXY", 0, 1, "fraction");
			// A size of 0 in pixels shows the image at its own size, here 400x300.
			WriteXY("size", 0, 0, "pixels");
			_Xml.WriteEndElement();
		}

		private void WriteXY(string element, double x, double y, string units)
		{
			_Xml.WriteStartElement(element);
			_Xml.WriteAttributeString("x", Num(x));
			_Xml.WriteAttributeString("y", Num(y));
			_Xml.WriteAttributeString("xunits", units);
			_Xml.WriteAttributeString("yunits", units);
			_Xml.WriteEndElement();
		}
	}
}
