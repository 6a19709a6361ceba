using System;
using System.Collections;
using RenmeLix.Analysis;

namespace RenmeLix.CommonImpacts
{
	public partial class CommonImpactsWizard
	{
		/// <summary>
		/// The buildings layer and each layer of the list must be found and hold geometry;
		/// the first that does not is named in a message and stops the page.
		/// </summary>
		private bool ValidateGeometry(ICVLayer buildingsLayer, ArrayList layers)
		{
			ArrayList all = new ArrayList();
			all.Add(buildingsLayer);
			all.AddRange(layers);
			foreach (ICVLayer layer in all)
			{
				if (layer == null || !layer.IsValid || layer.GeometryType == ecv_GeometryType.Null)
				{
					RenmeLix.BasicUI.MessageBox.Show(this,
						CIResourceLoader.CreateString("msg_msg_InvalidGeometry", new string[] { layer == null ? "" : layer.Name }),
						CIResourceLoader.LoadString("msg_title_InvalidGeometry"),
						RenmeLix.BasicUI.MessageBoxButtons.OK, RenmeLix.BasicUI.MessageBoxIcon.Exclamation);
					return false;
				}
			}
			return true;
		}
	}
}
