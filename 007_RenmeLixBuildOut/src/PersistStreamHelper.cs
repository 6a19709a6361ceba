/*
 * Stores a string in a COM stream as a 4-byte length followed by its UTF-8 bytes, writing and
 * reading one byte per call; Read expects exactly what Write produced, in the same order.
 */
using System;
using System.Text;
using ESRI.ArcGIS.esriSystem;

namespace RenmeLix.BuildOut
{
    /// <summary>
    /// Strings written to and read from a persist stream: the length (4 bytes) and then the UTF-8 bytes.
    /// </summary>
    internal static class PersistStreamHelper
    {
        public static void Write(IStream pstm, string value)
        {
            // A null value is stored as empty, so it reads back as an empty string, not null.
            byte[] data = Encoding.UTF8.GetBytes(value ?? "");
            uint written;
            // The prefix counts UTF-8 bytes, not characters: "é" gives 2.
            foreach (byte b in BitConverter.GetBytes(data.Length))
            {
                byte x = b;
                pstm.RemoteWrite(ref x, 1, out written);
            }
            for (int i = 0; i < data.Length; i++)
                pstm.RemoteWrite(ref data[i], 1, out written);
        }

        public static void Read(ref IStream pstm, ref string value)
        {
            byte[] len = ReadBytes(pstm, 4);
            value = Encoding.UTF8.GetString(ReadBytes(pstm, BitConverter.ToInt32(len, 0)));
        }

        private static byte[] ReadBytes(IStream pstm, int count)
        {
            byte[] data = new byte[count];
            uint read;
            for (int i = 0; i < count; i++)
            {
                pstm.RemoteRead(out data[i], 1, out read);
                // A stream that ends early throws instead of returning a shorter string.
                if (read != 1)
                    throw new System.IO.EndOfStreamException();
            }
            return data;
        }
    }
}
