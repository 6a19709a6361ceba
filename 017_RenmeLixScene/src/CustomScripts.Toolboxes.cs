using RenmeLix.Analysis;

namespace RenmeLix.Scene
{
    public partial class CVCustomScripts
    {
        /// <summary>
        /// Unloads every toolbox added to the geoprocessor, so the next AddToolbox opens the
        /// toolbox file again (a script left holding it open is let go).
        /// </summary>
        static void RemoveAllCustomToolboxes(ICVAnalysis Analysis, ESRI.ArcGIS.Geoprocessing.IGeoProcessor2 gp)
        {
            if (_addedToolBoxes == null)
                return;
            foreach (string tbx in _addedToolBoxes)
            {
                try
                {
                    gp.RemoveToolbox(tbx);
                }
                catch (System.Exception)
                {
                }
            }
            _addedToolBoxes.Clear();
        }
    }
}
