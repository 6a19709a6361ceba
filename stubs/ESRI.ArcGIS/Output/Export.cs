// Stand-in for the ArcObjects API (ESRI.ArcGIS.Output): exporters write an image file of the asked pixel
// size. The map renderer is the host's, so the picture is a plain white image.
using System;
using System.Drawing;
using System.Drawing.Imaging;
using ESRI.ArcGIS.Geometry;

namespace ESRI.ArcGIS.Output
{
    public partial interface IExport
    {
        string ExportFileName { get; set; }
        double Resolution { get; set; }
        IEnvelope PixelBounds { get; set; }
        int StartExporting();
        void FinishExporting();
        void Cleanup();
    }

    public partial interface IExporter
    {
        string ExportFileName { get; set; }
        short Resolution { get; set; }
        IEnvelope PixelBounds { get; set; }
        int StartExporting();
        void FinishExporting();
    }

    public partial interface IJpegExporter
    {
        short Quality { get; set; }
        short Width { get; set; }
        short Height { get; set; }
    }

    /// <summary>Writes a white JPEG of the pixel bounds (or Width by Height) when exporting finishes.</summary>
    public abstract partial class ImageExporterBase
    {
        public string ExportFileName { get; set; }
        public IEnvelope PixelBounds { get; set; }
        public short Quality { get; set; }
        protected int W, H;

        public int StartExporting() { return 0; }

        public void FinishExporting()
        {
            int w = W > 0 ? W : (PixelBounds == null ? 1 : Math.Max(1, (int)PixelBounds.Width));
            int h = H > 0 ? H : (PixelBounds == null ? 1 : Math.Max(1, (int)PixelBounds.Height));
            using (Bitmap b = new Bitmap(w, h))
            {
                using (Graphics g = Graphics.FromImage(b)) g.Clear(Color.White);
                b.Save(ExportFileName, ImageFormat.Jpeg);
            }
        }

        public void Cleanup() { }
    }

    public partial class ExportJPEGClass : ImageExporterBase, IExport
    {
        public ExportJPEGClass() { Resolution = 96; }
        public double Resolution { get; set; }
    }

    public partial class JpegExporterClass : ImageExporterBase, IExporter, IJpegExporter
    {
        public JpegExporterClass() { Resolution = 96; Quality = 80; }
        public short Resolution { get; set; }
        // Until set, the size of the pixel bounds, as the exporter's own size follows them.
        public short Width { get { return (short)(W > 0 || PixelBounds == null ? W : PixelBounds.Width); } set { W = value; } }
        public short Height { get { return (short)(H > 0 || PixelBounds == null ? H : PixelBounds.Height); } set { H = value; } }
    }
}
