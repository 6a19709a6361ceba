// Stand-in for the ArcMap host program: a map's graphic elements in a .mxd document. An element that saves itself
// (IPersistStream, as a part's chart element does) is kept with its class id and the bytes it saved, and made again
// from its registered class when the document opens, as ArcMap does; other elements are not kept.
using System;
using System.Xml.Linq;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.esriSystem;

namespace ArcMap
{
    internal static partial class MxdFile
    {
        private static void WriteElements(IMap map, XElement m)
        {
            IGraphicsContainer gc = map as IGraphicsContainer;
            if (gc == null) return;
            gc.Reset();
            for (IElement e = gc.Next(); e != null; e = gc.Next())
            {
                IPersistStream p = e as IPersistStream;
                if (p == null) continue;
                Guid clsid;
                p.GetClassID(out clsid);
                MemoryBlobStreamClass s = new MemoryBlobStreamClass();
                p.Save(s, 0);
                object bytes;
                s.ExportToVariant(out bytes);
                m.Add(new XElement("Element", new XAttribute("clsid", clsid.ToString("B")), Convert.ToBase64String((byte[])bytes)));
            }
        }

        private static void ReadElements(XElement m, IMap map)
        {
            IGraphicsContainer gc = map as IGraphicsContainer;
            foreach (XElement x in m.Elements("Element"))
            {
                Type t = ComClassFinder.FindType((string)x.Attribute("clsid"));
                IPersistStream p = t == null ? null : Activator.CreateInstance(t) as IPersistStream;
                if (p == null || gc == null) { Console.Error.WriteLine("ArcMap: element class " + (string)x.Attribute("clsid") + " is not registered"); continue; }
                MemoryBlobStreamClass s = new MemoryBlobStreamClass();
                s.ImportFromVariant(Convert.FromBase64String(x.Value));
                p.Load(s);
                gc.AddElement((IElement)p, 0);
            }
        }
    }
}
