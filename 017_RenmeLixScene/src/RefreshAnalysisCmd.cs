using System;
using System.Runtime.InteropServices;

using ESRI.ArcGIS.SystemUI;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.ArcMapUI;
using ESRI.ArcGIS.Geometry;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Framework;
using ESRI.ArcGIS.ADF;
using ESRI.ArcGIS.Display;
using ESRI.ArcGIS.ArcScene;
using ESRI.ArcGIS.esriSystem;

using RenmeLix.Analysis;

namespace RenmeLix.Scene
{
	/// <summary>
	/// Pulls changes from an ArcMap session into the scene's analysis. The two analyses are matched
	/// by component ID.
	/// </summary>
	[ComVisible(true)]
	[Guid("2EAFEDDD-F6FF-4F27-B7B9-B217DFD67757")]
	[ProgId("RenmeLix.Scene.RefreshAnalysisCmd")]
	public class RefreshAnalysisCmd : BaseCommand
	{
		#region GUIDs
		public const string ClassId = "2EAFEDDD-F6FF-4F27-B7B9-B217DFD67757";
		public const string InterfaceId = "B9B83224-E05A-421B-AFE0-F47239DB38BE";
		public const string EventsId = "8945E277-4A3B-4A51-8B1D-00403221984B";
		public const string ProgId = "RenmeLix.Scene.RefreshAnalysisCmd";
		#endregion

    public RefreshAnalysisCmd()
      : base("RefreshAnalysis", "Refresh Analysis")
    {
      _sMessage = "Update this analysis with any changes made to the same analysis open in ArcMap.";
    }

    public override void OnClick()
    {
      IAppROT pAROT = null;
      IApplication pApp = null;
      ICVApplication pCVApp = null;

      try
      {
        // Scan running objects for a matching ArcMap app
        pAROT = new AppROTClass();
        // Every running ArcMap is checked. If several hold the same analysis, each one is copied
        // in turn, so the last match wins.
        for (int I = 0; I < pAROT.Count; I++)
        {
          pApp = pAROT[I];
          if (pApp.Name == "ArcMap")
          {
            // Found a running ArcMap app: get its extension
            pCVApp = (ICVApplication) RenmeLix.Analysis.ArcHelper.FindMxExtension(pApp,
              "RenmeLix.MxExtension.MxExtension");
            // Is the Analysis in ArcMap the same analysis that Scene has loaded?
            if (pCVApp.ActiveAnalysis != null)
            {
              // Matching is by ID only, not by file path.
              if (pCVApp.ActiveAnalysis.ID.Equals(this.SceneExtension.ActiveAnalysis.ID))
              {
                CopyAnalysis(pCVApp.ActiveAnalysis, this.SceneExtension.ActiveAnalysis);
              }
            }
          }
        }
      }
      catch (Exception e)
      {
        Util.ShowError(e);
      }
    }

    ~RefreshAnalysisCmd()
    {
      _App = null;
    }

    /// <summary>
    /// Round-trips src through a temp XML file so the new analysis is built inside the scene
    /// document, then copies it into dest. The delete sits outside the try, so the temp file is
    /// removed even after an error. A failing delete propagates to OnClick's handler.
    /// </summary>
    private void CopyAnalysis(ICVAnalysis src, ICVAnalysis dest)
    {
      string sFilename = null;   // temp file to write Analysis to

      try
      {
        // Conform the existing layers in the analysis src to the 
        // layers in scene
        ArcHelper.ConformLayers(src.Scenarios.BaseScenario.Map, (IBasicMap) this.Scene, dest);

        // Move the alert layer, if it exists
        ArcHelper.MoveAlertLayer((IBasicMap) this.Scene);

        // Write the ArcMap analysis to a temp file
        sFilename = System.IO.Path.GetTempFileName();
        src.Save(sFilename);

        // load the temp file into a Scene analysis
        XMLAnalysisReader reader = new XMLAnalysisReader();
        reader.LoadXML(sFilename);
        // Note: need to do it in this roundabout way to make
        // sure the scene analysis ends up in the same doc as scene.
        src = new CVAnalysis(this.SceneExtension, new SceneDocument((ISxDocument) Application.Document), true);
        // src now refers to the scene-side copy. The ArcMap analysis is not used after this point.
        reader.Read(src);

        // Copy new analysis to scene
        RenmeLix.Analysis.AnalysisCopier.CopyAnalysis(src, dest);

        // Force a redisplay of the analysis layers
        try
        {
          // Redraw errors are swallowed so that a display problem does not report a completed copy
          // as failed.
          foreach (ICVLayer pLayer in dest.Layers)
            dest.Document.RefreshView(pLayer);
        }
        catch (Exception)
        {
          // Fail silently for problems on redisplay
        }

      }
      catch (Exception e)
      {
        Util.ShowError(e);
      }

      // delete the temp file
      if (sFilename != null)
        System.IO.File.Delete(sFilename);
    }

    public override bool Enabled
    {
      get
      {
        // Checking base first skips the ArcMap lookup whenever the command is already disabled.
        bool rc = base.Enabled;
        if (rc)
        {
          // Enabled only if ArcMap running and with the same analysis open
          if (ArcHelper.FindArcMap(this.SceneExtension.ActiveAnalysis) == null)
            rc = false;
        }
        return rc;
      }
    }
	}
}
