// The string table and images of Custom Impacts are Common Impacts' (CIResourceLoader of 008).
global using CIResourceLoader = RenmeLix.CommonImpacts.CIResourceLoader;
// The wizard's files name these beside System and System.Windows.Forms: the product's own are meant.
global using MessageBoxButtons = RenmeLix.BasicUI.MessageBoxButtons;
global using MessageBoxIcon = RenmeLix.BasicUI.MessageBoxIcon;
global using StringComparer = RenmeLix.Analysis.StringComparer;
