// Stand-in for the ArcObjects API (ESRI.ArcGIS.ArcMapUI): the open table windows that 015's display mode hides and
// shows again, and the members it uses. Written from the callers, not the real library.
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.esriSystem;

namespace ESRI.ArcGIS.ArcMapUI
{
    public partial interface IDataWindow
    {
        void Show(bool show);
    }

    public partial interface IDataWindow2 : IDataWindow
    {
    }

    public partial interface ITableWindow3 : ITableWindow2
    {
        void FindOpenTableWindows(ISet set);
    }

    public partial class TableWindowClass : ITableWindow3, IDataWindow2
    {
        public IFeatureLayer FeatureLayer
        {
            get { return Layer as IFeatureLayer; }
            set { Layer = value; }
        }

        /// <summary>Adds every table window shown in this process to the set.</summary>
        public void FindOpenTableWindows(ISet set)
        {
            foreach (TableWindowClass w in Open_.ToArray())
                if (w.IsVisible) set.Add(w);
        }
    }
}
