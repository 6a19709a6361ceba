// Stand-in for the ArcObjects API (ESRI.ArcGIS.esriSystem): cloning of stand-in objects.
namespace ESRI.ArcGIS.esriSystem
{
    public partial interface IClone
    {
        IClone Clone();
        void Assign(IClone src);
        bool IsEqual(IClone other);
        bool IsIdentical(IClone other);
    }
}
