// Stand-in for the ArcObjects API (ESRI.ArcGIS.esriSystem): the object stream and the memory stream's
// file methods that part 021 (and 005's CVTemplateFile) use to keep a map inside a template, written
// from their calls; not the real library.
using System.IO;

namespace ESRI.ArcGIS.esriSystem
{
    public partial class MemoryBlobStreamClass
    {
        // The object stream that reads and writes this stream's bytes (ObjectStreamClass.Stream).
        internal ObjectStreamClass ObjectStream;

        /// <summary>Writes the stream's bytes to a file, with what an object stream wrote into it.</summary>
        public void SaveToFile(string fileName)
        {
            if (ObjectStream != null)
                ObjectStream.CopyTo(this);
            File.WriteAllBytes(fileName, Data.ToArray());
        }

        /// <summary>Replaces the stream's bytes with a file's and reads again from the start.</summary>
        public void LoadFromFile(string fileName)
        {
            byte[] bytes = File.ReadAllBytes(fileName);
            Data.SetLength(0);
            Data.Write(bytes, 0, bytes.Length);
            Data.Position = 0;
        }
    }

    public partial interface IObjectStream : IStream
    {
        IStream Stream { get; set; }
    }

    /// <summary>
    /// A stream that persists objects into another stream (Stream). Objects are read from and written
    /// to a working copy of that stream's bytes; the stream takes the written bytes back when saved.
    /// </summary>
    public partial class ObjectStreamClass : MemoryBlobStreamClass, IObjectStream
    {
        private IStream _stream;

        public IStream Stream
        {
            get { return _stream; }
            set
            {
                _stream = value;
                Data.SetLength(0);
                MemoryBlobStreamClass target = value as MemoryBlobStreamClass;
                if (target != null)
                {
                    target.ObjectStream = this;
                    long position = target.Data.Position;
                    target.Data.WriteTo(Data);
                    Data.Position = position;
                }
            }
        }

        internal void CopyTo(MemoryBlobStreamClass target)
        {
            target.Data.SetLength(0);
            Data.WriteTo(target.Data);
        }
    }
}
