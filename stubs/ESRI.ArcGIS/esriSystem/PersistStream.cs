// Stand-in for the ArcObjects API (ESRI.ArcGIS.esriSystem): IPersistStream names GetClassID itself, as the COM
// interface does, so a class can implement it for both IPersist and IPersistStream. Written from the callers.
namespace ESRI.ArcGIS.esriSystem
{
    public partial interface IPersistStream
    {
        new void GetClassID(out System.Guid pClassID);
    }
}

namespace ESRI.ArcGIS.esriSystem
{
    /// <summary>A memory stream's bytes as a value (a byte array), for the host to keep what an object saved.</summary>
    public partial interface IMemoryBlobStreamVariant
    {
        void ExportToVariant(out object value);
        void ImportFromVariant(object value);
    }

    public partial class MemoryBlobStreamClass : IMemoryBlobStreamVariant
    {
        public void ExportToVariant(out object value) { value = Data.ToArray(); }

        public void ImportFromVariant(object value)
        {
            byte[] bytes = (byte[])value;
            Data.SetLength(0);
            Data.Write(bytes, 0, bytes.Length);
            Data.Position = 0;
        }
    }
}
