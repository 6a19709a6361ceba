// Stand-in for the OLE automation font (stdole.IFontDisp, StdFont) the ArcObjects text symbols carry: name, size in
// points and weight, as data. Written from part 020's calls, not the real library.
namespace stdole
{
    public partial interface IFontDisp
    {
        string Name { get; set; }
        decimal Size { get; set; }
        bool Bold { get; set; }
    }

    public partial class StdFontClass : IFontDisp
    {
        public StdFontClass() { Name = "Arial"; Size = 8m; }

        public string Name { get; set; }
        public decimal Size { get; set; }
        public bool Bold { get; set; }

        /// <summary>The GDI+ font of the same face, size and weight.</summary>
        internal System.Drawing.Font ToFont()
        {
            return new System.Drawing.Font(Name, (float)Size, Bold ? System.Drawing.FontStyle.Bold : System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point);
        }
    }

    public partial class StdFont : StdFontClass { }
}
