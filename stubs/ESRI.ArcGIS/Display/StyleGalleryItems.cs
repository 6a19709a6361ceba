// Stand-in for the ArcObjects API (ESRI.ArcGIS.Display): style gallery items and their storage (the style files a
// gallery holds), with the members 007 uses. The gallery keeps the files added to it and the items put in it;
// style files are not read. Written from the callers, not the real library.
using System.Collections.Generic;
using System.Linq;

namespace ESRI.ArcGIS.Display
{
    public partial interface IEnumStyleGalleryItem
    {
        IStyleGalleryItem Next();
        void Reset();
    }

    public partial interface IStyleGalleryItem
    {
        string Name { get; set; }
        object Item { get; set; }
        string Category { get; set; }
    }

    public partial interface IStyleGalleryStorage
    {
        int FileCount { get; }
        string get_File(int index);
        void AddFile(string path);
    }

    public partial interface IStyleGallery
    {
        IEnumStyleGalleryItem get_Items(string className, string styleSet, string category);
    }

    public partial class StyleGalleryItemClass : IStyleGalleryItem
    {
        public string Name { get; set; }
        public object Item { get; set; }
        public string Category { get; set; }
        internal string ClassName, StyleSet;
    }

    internal sealed class EnumStyleGalleryItem : IEnumStyleGalleryItem
    {
        private readonly List<IStyleGalleryItem> _items;
        private int _pos;
        public EnumStyleGalleryItem(IEnumerable<IStyleGalleryItem> items) { _items = items.ToList(); }
        public IStyleGalleryItem Next() { return _pos < _items.Count ? _items[_pos++] : null; }
        public void Reset() { _pos = 0; }
    }

    /// <summary>The files and items of a style gallery.</summary>
    public class StyleGalleryStore
    {
        public readonly List<string> Files = new List<string>();
        public readonly List<StyleGalleryItemClass> Items = new List<StyleGalleryItemClass>();

        public IEnumStyleGalleryItem Select(string className, string styleSet, string category)
        {
            return new EnumStyleGalleryItem(Items.Where(i => i.ClassName == className
                && (string.IsNullOrEmpty(styleSet) || string.Equals(i.StyleSet, styleSet, System.StringComparison.OrdinalIgnoreCase))
                && (string.IsNullOrEmpty(category) || i.Category == category)).Cast<IStyleGalleryItem>());
        }
    }
}

namespace ESRI.ArcGIS.Framework
{
    using ESRI.ArcGIS.Display;

    public partial class StyleGalleryClass : IStyleGalleryStorage
    {
        private readonly StyleGalleryStore _store = new StyleGalleryStore();
        public int FileCount { get { return _store.Files.Count; } }
        public string get_File(int index) { return _store.Files[index]; }
        public void AddFile(string path) { if (!_store.Files.Contains(path)) _store.Files.Add(path); }
        public IEnumStyleGalleryItem get_Items(string className, string styleSet, string category) { return _store.Select(className, styleSet, category); }
    }
}
