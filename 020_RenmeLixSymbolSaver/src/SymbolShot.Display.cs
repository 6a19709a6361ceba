using ESRI.ArcGIS.Display;

namespace RenmeLix.SymbolSaver
{
    public partial class SymbolShot
    {
        /// <summary>
        /// A transformation showing the map rectangle (0, 0, width, height) on a device of
        /// deviceWidth x deviceHeight pixels at the given resolution.
        /// </summary>
        private IDisplayTransformation MakeDisplayTransformation(double width, double height, int deviceWidth, int deviceHeight, int dpi)
        {
            IDisplayTransformation transformation = new DisplayTransformationClass();
            transformation.Bounds = MakeEnvelope(0, 0, width, height);
            transformation.VisibleBounds = MakeEnvelope(0, 0, width, height);
            transformation.DeviceFrame = MakeRect(0, 0, deviceWidth, deviceHeight);
            transformation.Resolution = dpi;
            return transformation;
        }
    }
}
