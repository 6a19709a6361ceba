/*
 * Stores a named set of layer renderers, keyed by layer GUID, with an optional legend preview
 * image, and persists them as a dictionary of strings. Load and Save convert between that
 * dictionary and the in-memory state; renderers are hex strings produced by Util and the preview
 * is PNG bytes in hex. SetRenderer and SetCurrentRenderer(s) capture renderers from layers, and
 * Apply pushes every stored renderer onto the matching layer in each scenario of an analysis.
 * GetLegendPreview briefly swaps the stored renderers into a map, draws and crops a legend bitmap,
 * then restores the original renderers. Any change to a renderer clears the cached preview, so the
 * next Save omits the image until a preview is generated again.
 */
using System;
using System.Collections.Generic;
using System.Collections;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using System.IO;
using System.Drawing;
using System.Drawing.Imaging;
using RenmeLix.Analysis;
using ESRI.ArcGIS.esriSystem;
using ESRI.ArcGIS.Display;
using ESRI.ArcGIS.Geometry;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.ArcMapUI;

namespace RenmeLix.SymbolSaver
{
    public partial class SymbolShot
    {
        /// <summary>
        /// Renderer objects keyed by the layer's GUID; values are cast to feature or raster
        /// renderer interfaces when applied, so each must fit its layer type.
        /// </summary>
        Dictionary<Guid, object> _Renderers;
        string _Name;
        /// <summary>
        /// Cached legend image; null whenever renderers changed after the last preview or no
        /// preview was loaded.
        /// </summary>
        Bitmap _Preview;

        public SymbolShot()
        {
            _Renderers = new Dictionary<Guid, object>();
        }
        /// <summary>
        /// Chains to the default constructor first so the dictionary exists before Load fills it.
        /// </summary>
        public SymbolShot(IDictionary settings) : this()
        {
            this.Load(settings);
        }

        /// <summary>
        /// Expects a "Name" string and a "Layers" dictionary mapping GUID strings to hex renderer
        /// strings; a malformed key makes the Guid constructor throw. Entries already in _Renderers
        /// stay unless a key repeats, and "Preview" is optional.
        /// </summary>
        public void Load(IDictionary settings)
        {
            _Name = (string)settings["Name"];
            foreach (DictionaryEntry e in (IDictionary)settings["Layers"])
            {
                string layerID = (string)e.Key;
                object renderer = Util.LoadFromHex((string)e.Value);
                _Renderers[new Guid(layerID)] = renderer;
            }
            if (settings.Contains("Preview"))
                _Preview = LoadBitmap((string)settings["Preview"]);
        }
    
        /// <summary>
        /// Produces the same shape Load reads; the "D" format writes the hyphenated GUID form that
        /// Load parses back. Each stored renderer must implement IPersistStream or the cast throws.
        /// </summary>
        public IDictionary Save()
        {
            IDictionary settings = new Hashtable();
            settings["Name"] = _Name;
            IDictionary layerSettings = new Hashtable();
            settings["Layers"] = layerSettings;
            foreach (Guid layerID in _Renderers.Keys)
            {
                string layerKey = layerID.ToString("D");
                string rendererKey = Util.SaveToHex((IPersistStream)_Renderers[layerID]);
                layerSettings[layerKey] = rendererKey;
            }
            // A null preview writes no key, which Load treats as having no image.
            if (_Preview != null)
                settings["Preview"] = SaveBitmap(_Preview);
            return settings;
        }

        public string Name { get { return _Name; } set { _Name = value; } }

        /// <summary>
        /// Uses the dictionary indexer, so a layer with no stored renderer throws
        /// KeyNotFoundException.
        /// </summary>
        public object GetRenderer(ICVLayer layer)
        {
            return _Renderers[layer.ID];
        }

        public void SetRenderer(ICVLayer layer, object renderer)
        {
            // The result of Util.CopyObject is what gets stored; when that result is null the
            // layer's entry is removed instead.
            renderer = Util.CopyObject(renderer);
            if (renderer == null)
                _Renderers.Remove(layer.ID);
            else
                _Renderers[layer.ID] = renderer;
            // Any renderer change makes the cached preview out of date, so it is dropped.
            _Preview = null;
        }

        public void SetCurrentRenderer(ICVLayer cvlayer)
        {
            // Layers that are neither feature nor raster layers leave the stored entry unchanged.
            object arclayer = cvlayer.GetArcLayer("");
            if (arclayer is IGeoFeatureLayer)
                SetRenderer(cvlayer, ((IGeoFeatureLayer)arclayer).Renderer);
            else if (arclayer is IRasterLayer)
                SetRenderer(cvlayer, ((IRasterLayer)arclayer).Renderer);
        }

        public void SetCurrentRenderers(ICollection cvlayers)
        {
            foreach (ICVLayer cvlayer in cvlayers)
                SetCurrentRenderer(cvlayer);
        }

        /// <summary>
        /// Stored layer IDs that the analysis does not contain are skipped. For each found layer,
        /// the stored renderer is assigned to the arc layer of every scenario.
        /// </summary>
        public void Apply(ICVAnalysis analysis)
        {
            foreach (Guid layerID in _Renderers.Keys)
            {
                ICVLayer cvlayer = analysis.Layers[layerID];
                var renderer = _Renderers[layerID];
                if (cvlayer != null)
                {
                    foreach (ICVScenario scenario in analysis.Scenarios)
                    {
                        object arclayer = cvlayer.GetArcLayer(scenario.Name);
                        if (arclayer is IGeoFeatureLayer)
                            ((IGeoFeatureLayer)arclayer).Renderer = (IFeatureRenderer)renderer;
                        else if (arclayer is IRasterLayer)
                            ((IRasterLayer)arclayer).Renderer = (IRasterRenderer)renderer;
                    }
                }
            }
            // Marked dirty even when no layer matched.
            analysis.Dirty = true;
        }

        /// <summary>
        /// Works in three phases: swap stored renderers into matching map layers, build and export
        /// a legend, and restore in finally. Only layers whose original renderer was non-null are
        /// recorded, and only recorded layers are put back. If an exception occurs before the
        /// export, the message box shows it and the earlier _Preview is returned.
        /// </summary>
        public Bitmap GetLegendPreview(ICVAnalysis analysis, IMap map)
        {
            // First remember all the layers we modified
            Dictionary<ILayer, Object> layerMap = new Dictionary<ILayer, Object>();
            try
            {
                IMxDocument doc = (IMxDocument)analysis.Document.Document;

                foreach (ILayer arclayer in ArcHelper.GetLayerArray((IBasicMap)map, "{6CA416B1-E160-11D2-9F4E-00C04F6BC78E}"))
                {
                    // The map layer is matched to an analysis layer through its integer ID here,
                    // while the stored dictionary is keyed by the analysis layer's GUID.
                    int layerId = ArcHelper.GetLayerId(arclayer);
                    ICVLayer cvlayer = analysis.Layers[layerId];
                    if (cvlayer != null && _Renderers.ContainsKey(cvlayer.ID))
                    {
                        object renderer = null;
                        if (arclayer is IGeoFeatureLayer)
                        {
                            renderer = ((IGeoFeatureLayer)arclayer).Renderer;
                            ((IGeoFeatureLayer)arclayer).Renderer = (IFeatureRenderer)_Renderers[cvlayer.ID];
                        }
                        else if (arclayer is IRasterLayer)
                        {
                            renderer = ((IRasterLayer)arclayer).Renderer;
                            ((IRasterLayer)arclayer).Renderer = (IRasterRenderer)_Renderers[cvlayer.ID];
                        }
                        if (renderer != null)
                            layerMap[arclayer] = renderer;
                    }
                }
                
                // Render a legend
                ILegendFormat format = new LegendFormatClass();
                // Several gaps are assigned twice; the later values (LayerNameGap 10, HeadingGap
                // 10, TitleGap 10) are the ones in effect.
                format.GroupGap = 22;
                format.TitleGap = 0;
                format.LayerNameGap = 0;
                format.HeadingGap = 5;
                format.HorizontalPatchGap = 10;
                format.VerticalPatchGap = 8;
                format.VerticalItemGap = 10;
                format.LayerNameGap = 10;
                format.HeadingGap = 10;
                format.TitleGap = 10;
                format.TitlePosition = esriRectanglePosition.esriBottomSide;
                format.ShowTitle = false;
                format.Scale(1.0, 1.0);
                format.TitleSymbol = SetFont(format.TitleSymbol, "Tahoma", 10f, false);
                ILegend legend = new LegendClass_2();
                legend.Map = map;
                legend.Format = format;
                
                int dpi = 96;
                IDisplay display = new SimpleDisplayClass();
                // A fixed 100 by 100 transformation at 96 dpi, used only so CreateGraphics can lay
                // out each item before bounds are measured.
                display.DisplayTransformation = MakeDisplayTransformation(100, 100, 100, 100, dpi);
                ArrayList indicesToRemove = new ArrayList();
                for (int i = 0; i < legend.ItemCount; i++)
                {
                    ILegendItem item = legend[i];
                    ILayer arclayer = item.Layer;
                    // Items for IMS, map server and WMS sublayers that are not data layers are
                    // dropped from the legend; all other items get black Tahoma text at 14, 12 and
                    // 9 points.
                    if ((arclayer is IIMSSubLayer && !(arclayer is IDataLayer)) ||
                        (arclayer is IMapServerSublayer && !(arclayer is IDataLayer)) ||
                        (arclayer is IWMSLayer && !(arclayer is IDataLayer)))
                    {
                        indicesToRemove.Add(i);
                    }
                    else
                    {
                        item.LayerNameSymbol = SetFont(item.LayerNameSymbol, "Tahoma", 14f, false);
                        item.LayerNameSymbol = SetColor(item.LayerNameSymbol, 0, 0, 0);
                        item.HeadingSymbol = SetFont(item.HeadingSymbol, "Tahoma", 12f, false);
                        item.HeadingSymbol = SetColor(item.HeadingSymbol, 0, 0, 0);
                        item.LegendClassFormat.LabelSymbol = SetFont(item.LegendClassFormat.LabelSymbol, "Tahoma", 9f, false);
                        item.LegendClassFormat.LabelSymbol = SetColor(item.LegendClassFormat.LabelSymbol, 0, 0, 0);
                        item.CreateGraphics(display, format);
                    }
                }
                // Removal runs from the highest index down so earlier indices stay valid; with
                // indices 1 and 3, removing 1 first would shift the old item 3 to index 2.
                for (int i = indicesToRemove.Count - 1; i >= 0; i--)
                    legend.RemoveItem((int)indicesToRemove[i]);
                legend.Refresh();
                _Preview = ExportLegend(legend, dpi);
                
            }
            catch (Exception e)
            {
                MessageBox.Show(e.ToString());
            }
            finally
            {
                // Restore the original renderers
                foreach (ILayer layer in layerMap.Keys)
                {
                    if (layer is IGeoFeatureLayer)
                        ((IGeoFeatureLayer)layer).Renderer = (IFeatureRenderer)layerMap[layer];
                    else if (layer is IRasterLayer)
                        ((IRasterLayer)layer).Renderer = (IRasterRenderer)layerMap[layer];
                }
            }
            return _Preview;
        }

        /// <summary>
        /// Measures the legend, sizes a bitmap to the bounds plus 15 pixels each way, paints it
        /// white, draws the legend inset by 5 pixels, then crops the top. For example, bounds 180.3
        /// by 90.0 give a 196 by 105 bitmap.
        /// </summary>
        private Bitmap ExportLegend(ILegend legend, int dpi)
        {
            Bitmap result = null;
            try
            {
                IDisplay display = new SimpleDisplayClass();
                IEnvelope env = new EnvelopeClass();
                legend.QueryBounds(display, null, env);
                int width = (int)Math.Ceiling(env.Width) + 15;
                int height = (int)Math.Ceiling(env.Height) + 15;
                // Maps the measured legend extent onto the padded pixel size so drawing
                // coordinates land inside the bitmap.
                display.DisplayTransformation = MakeDisplayTransformation(env.Width, env.Height, width, height, dpi);

                SimpleFillSymbolClass fillSymbol = new SimpleFillSymbolClass();
                fillSymbol.Color = MakeColor(255, 255, 255);
                fillSymbol.Style = esriSimpleFillStyle.esriSFSSolid;
                ILineSymbol lineSymbol = fillSymbol.Outline;
                lineSymbol.Width = 0;
                lineSymbol.Color = MakeColor(255, 255, 255);
                // A zero-width white outline keeps the background rectangle from adding a visible
                // border.
                fillSymbol.Outline = lineSymbol;

                result = new Bitmap(width, height, PixelFormat.Format32bppArgb);
                Graphics graphics = Graphics.FromImage(result);
                using (graphics)
                {
                    // The device context from GetHdc must be released before the Graphics is
                    // disposed; StartDrawing and FinishDrawing bracket all drawing on that
                    // context.
                    IntPtr hdc = graphics.GetHdc();
                    display.StartDrawing(hdc.ToInt32(), (short)esriScreenCache.esriNoScreenCache);
                    display.SetSymbol(fillSymbol);
                    env = MakeEnvelope(0, 0, width, height);
                    display.DrawRectangle(env);
                    env = MakeEnvelope(5, 5, width - 5, height - 5);
                    legend.Draw(display, new CancelTrackerClass(), env);
                    display.FinishDrawing();
                    graphics.ReleaseHdc(hdc);
                }
            }
            catch (Exception e)
            {
                MessageBox.Show(e.ToString());
            }
            return TrimBitmap(result);
        }

        private const int TRIM_BORDER = 5;
        /// <summary>
        /// Finds the first row holding a pixel that is neither opaque white nor fully transparent,
        /// keeps TRIM_BORDER rows above it, and cuts away everything higher. Only the top is
        /// trimmed. With width 200 and the first such pixel at index 4130, the row is 20, so 15
        /// rows are cut. If every pixel is white or transparent, n stays 0 and the full image is
        /// copied.
        /// </summary>
        private Bitmap TrimBitmap(Bitmap input)
        {
            Rectangle src = new Rectangle(0, 0, input.Width, input.Height);
            Rectangle dest, src2;
            BitmapData data = input.LockBits(src, ImageLockMode.ReadOnly, PixelFormat.Format32bppArgb);
            int n = 0; // Number of rows to trim from top
            // At 32 bits per pixel each row is exactly Width ints wide, so copying Height × Width
            // ints from Scan0 covers the whole image in row-major order.
            int imageLength = data.Height * data.Width;
            // Opaque white in ARGB, which as a signed int is -1.
            int white = (-1 << 24) | 0xffffff; // White
            int[] pixels = new int[imageLength]; 
            Marshal.Copy(data.Scan0, pixels, 0, pixels.Length);
            for (int i = 0; i < imageLength; i++)
            {
                if (pixels[i] != white && pixels[i] != 0)
                {
                    n = (int)Math.Floor(i / (float)data.Width);
                    break;
                }
            }
            input.UnlockBits(data);
            
            n = Math.Max(0, n - TRIM_BORDER);
            dest = new Rectangle(0, 0, data.Width, data.Height - n);
            src2 = new Rectangle(0, n, dest.Width, dest.Height);
            Bitmap trimmed = new Bitmap(dest.Width, dest.Height, PixelFormat.Format32bppArgb);
            Graphics g = Graphics.FromImage(trimmed);
            g.DrawImage(input, dest, src2, GraphicsUnit.Pixel);
            g.Dispose();
            return trimmed;
        }

        private IEnvelope MakeEnvelope(double xmin, double ymin, double xmax, double ymax)
        {
            EnvelopeClass result = new EnvelopeClass();
            result.PutCoords(xmin, ymin, xmax, ymax);
            return result;
        }

        /// <summary>
        /// Finds the layout frame that holds the map, creates a surround frame of the given class
        /// ID on it, names the surround and places the element at the envelope.
        /// </summary>
        private IElement CreateSurround(UID id, IEnvelope env, string name, IMap map, IPageLayout layout)
        {
            IMapFrame frame = (IMapFrame)((IGraphicsContainer)layout).FindFrame(map);
            IMapSurroundFrame mapSurroundFrame = frame.CreateSurroundFrame(id, null);
            mapSurroundFrame.MapSurround.Name = name;
            IElement elem = (IElement)mapSurroundFrame;
            elem.Geometry = env;
            return elem;
        }

        private tagRECT MakeRect(int left, int top, int right, int bottom)
        {
            tagRECT rt;
            rt.left = left;
            rt.right = right;
            rt.top = top;
            rt.bottom = bottom;
            return rt;
        }

        /// <summary>
        /// Stacks the bitmaps vertically, left-aligned: width is the widest input and height the
        /// sum. A 120×40 and a 200×30 give 200×70 with the second drawn at y = 40. An empty list
        /// leaves both sizes 0, which the Bitmap constructor rejects with an ArgumentException.
        /// </summary>
        private Bitmap CombineBitmaps(List<Bitmap> bitmaps)
        {
            Bitmap image;
            Graphics graphics;
            int width = 0, height = 0;
            foreach (Bitmap bmp in bitmaps)
            {
                if (bmp.Width > width)
                    width = bmp.Width;
                height += bmp.Height;
            }
            image = new Bitmap(width, height, PixelFormat.Format32bppArgb);
            graphics = Graphics.FromImage(image);
            int y = 0;
            foreach (Bitmap bmp in bitmaps)
            {
                graphics.DrawImageUnscaled(bmp, 0, y);
                y += bmp.Height;
            }
            graphics.Dispose();
            return image;
        }

        /// <summary>
        /// Encodes the image as PNG and returns its bytes in hex; any failure returns an empty
        /// string.
        /// </summary>
        private string SaveBitmap(Bitmap bmp)
        {
            try
            {
                MemoryStream ms = new MemoryStream();
                bmp.Save(ms, ImageFormat.Png);
                // The stream position is at the end after Save, so it is rewound before reading
                // the bytes back.
                ms.Seek(0, SeekOrigin.Begin);
                byte[] bytes = new byte[ms.Length];
                ms.Read(bytes, 0, bytes.Length);
                ms.Close();
                return Util.ToHex(bytes);
            }
            catch
            {
                return "";
            }
        }

        /// <summary>
        /// Any decoding failure, including bad hex or image data, returns null. The stream is not
        /// disposed because a Bitmap built from a stream needs that stream for its lifetime.
        /// </summary>
        private Bitmap LoadBitmap(string hex)
        {
            try
            {
                MemoryStream ms = new MemoryStream(Util.FromHex(hex));
                return new Bitmap(ms);
            }
            catch
            {
                return null;
            }
        }

        private ITextSymbol MakeTextSymbol(string fontName, float fontSize, bool fontBold)
        {
            ITextSymbol symbol = new TextSymbolClass();
            symbol.Font = SetFont(symbol.Font, fontName, fontSize, fontBold);
            return symbol;
        }

        /// <summary>
        /// A negative red value returns a null color, in which case green and blue are ignored;
        /// otherwise the three components are set as given.
        /// </summary>
        private IColor MakeColor(int r, int g, int b)
        {
            RgbColorClass color = new RgbColorClass();
            if (r < 0)
                color.NullColor = true;
            else
            {
                color.Red = r;
                color.Green = g;
                color.Blue = b;
            }
            return color;
        }

        /// <summary>
        /// Sets the color on the same symbol and returns it, so callers can assign the result back
        /// to a property.
        /// </summary>
        private ITextSymbol SetColor(ITextSymbol symbol, int r, int g, int b)
        {
            symbol.Color = MakeColor(r, g, b);
            return symbol;
        }

        private ITextSymbol SetFont(ITextSymbol symbol, string fontName, float fontSize, bool fontBold)
        {
            symbol.Font = SetFont(symbol.Font, fontName, fontSize, fontBold);
            return symbol;
        }

        /// <summary>
        /// A null or empty face keeps the font's current name; size and bold are always applied,
        /// and Size takes a decimal, hence the conversion.
        /// </summary>
        private stdole.IFontDisp SetFont(stdole.IFontDisp font, string face, float size, bool bold)
        {
            if (!string.IsNullOrEmpty(face))
                font.Name = face;
            font.Size = Convert.ToDecimal(size);
            font.Bold = bold;
            return font;
        }
    }
}
