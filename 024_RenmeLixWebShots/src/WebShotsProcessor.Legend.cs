/*
 * Renders one legend image per qualifying map layer, saves each as a PNG and returns legend items
 * that point at those files. ExportLegendImages builds a single-item legend for each layer and
 * passes it to DrawLegend. DrawLegend measures the legend, sizes a white bitmap to fit it with a
 * margin, and draws it through the bitmap's device context. The caller owns the returned bitmap
 * and disposes it after saving.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;

using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Display;
using ESRI.ArcGIS.Geometry;
using ESRI.ArcGIS.esriSystem;

using RenmeLix.Analysis;

namespace RenmeLix.WebShots
{
	internal partial class WebShotsProcessor
	{
		/// <summary>
		/// Writes one legend image per visible analysis layer of the focus map into the image
		/// folder (Legend_&lt;layer&gt;.png) and gives the legend items sorted by name.
		/// </summary>
		private ArrayList ExportLegendImages(string sImageFolder, ArrayList alScenarios)
		{
			ArrayList alLegends = new ArrayList();
			IMap map = (IMap)ArcHelper.GetFocusMap(WSData.Analysis);
			foreach (ILayer layer in ArcHelper.GetLayerArray((IBasicMap)map))
			{
				// Hidden layers, and layers whose name the analysis does not list, get no image
				// and no legend item.
				if (!layer.Visible || WSData.Analysis.Layers[layer.Name] == null)
					continue;
				ILegend legend = new LegendClass();
				legend.AddItem(new HorizontalLegendItemClass { Layer = layer });
				legend.Refresh();
				string sFileName = "Legend_" + GetCleanSystemName(layer.Name) + ".png";
				using (Bitmap bmp = DrawLegend(legend))
					bmp.Save(Path.Combine(sImageFolder, sFileName), ImageFormat.Png);
				alLegends.Add(new WSLegendItem(layer.Name, layer, WebShotsReport.ImageFolderName + "/" + sFileName));
			}
			alLegends.Sort(new LegendSorterA());
			return alLegends;
		}

		private Bitmap DrawLegend(ILegend legend)
		{
			IDisplay display = new SimpleDisplayClass();
			IEnvelope env = new EnvelopeClass();
			legend.QueryBounds(display, null, env);
			// Ten pixels leave a 5-pixel margin on each side, so a legend 123.4 wide gives 124 +
			// 10 = 134.
			int width = (int)Math.Ceiling(env.Width) + 10;
			int height = (int)Math.Ceiling(env.Height) + 10;
			IDisplayTransformation transformation = new DisplayTransformationClass();
			IEnvelope bounds = new EnvelopeClass();
			bounds.PutCoords(0, 0, width, height);
			// Bounds and device frame both match the bitmap size, so one display unit maps to one
			// pixel.
			transformation.Bounds = bounds;
			transformation.VisibleBounds = bounds;
			transformation.DeviceFrame = MakeRect(0, 0, width, height);
			transformation.Resolution = 96;
			display.DisplayTransformation = transformation;

			Bitmap bmp = new Bitmap(width, height, PixelFormat.Format32bppArgb);
			using (Graphics graphics = Graphics.FromImage(bmp))
			{
				graphics.Clear(Color.White);
				IntPtr hdc = graphics.GetHdc();
				display.StartDrawing(hdc.ToInt32(), (short)esriScreenCache.esriNoScreenCache);
				IEnvelope inset = new EnvelopeClass();
				// The inset matches the 5-pixel margin added to the size above.
				inset.PutCoords(5, 5, width - 5, height - 5);
				legend.Draw(display, new CancelTrackerClass(), inset);
				display.FinishDrawing();
				// FinishDrawing runs first, while the handle is still held, and the handle is
				// released before the Graphics is disposed.
				graphics.ReleaseHdc(hdc);
			}
			return bmp;
		}
	}
}
