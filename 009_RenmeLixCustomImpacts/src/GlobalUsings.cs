// The string table and images of Custom Impacts are Common Impacts' (CIResourceLoader of 008).
global using CIResourceLoader = RenmeLix.CommonImpacts.CIResourceLoader;
// The wizard's files name these beside System and System.Windows.Forms: the product's own are meant.
global using MessageBoxButtons = RenmeLix.BasicUI.MessageBoxButtons;
global using MessageBoxIcon = RenmeLix.BasicUI.MessageBoxIcon;
global using StringComparer = RenmeLix.Analysis.StringComparer;
// The classification grid's text columns are 005's.
global using DataGridLabelNameColumn = RenmeLix.AnalysisUI.DataGridLabelNameColumn;
