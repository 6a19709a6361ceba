/*
 * Loads a style XML file into a shape type and a list of styles that are exposed read-only. Load
 * builds a Style from each "Style" folder under any top-level "Styles" element and reads that
 * element's ShapeType.
 */
using RenmeLix.Analysis;
using System.Xml;

namespace RenmeLix.Sketch
{
	public class StyleFile
	{
        /// <summary>
        /// Styles stays null until Load is called.
        /// </summary>
        public StyleFile()
        {
        }

		/// <summary>
		/// Existing style file constructor
		/// </summary>
		/// <param name="filename"></param>
		public StyleFile(string filename)
		{
			Load(filename);
		}

		/// <summary>
		/// Existing style file loading method
		/// </summary>
		/// <param name="filename"></param>
		public void Load(string filename)
		{
			// If the file has no "Styles" root, ShapeType ends as Null and Styles is empty.
			ecv_GeometryType shapeType=ecv_GeometryType.Null;
			XmlDocument xmlDoc=new XmlDocument();
			xmlDoc.Load(filename);

			StyleCollection styles=new StyleCollection();
			Style style;
			foreach(XmlNode rootNode in xmlDoc.ChildNodes)
			{
				if (rootNode.Name=="Styles")
				{
					XmlSerializeContext context=new XmlSerializeContext(rootNode);
					shapeType=(ecv_GeometryType)context.GetInt32("ShapeType", 0);
					foreach(XmlSerializeContext styleContext in context.GetFolders("Style"))
					{
						style=new Style();
						style.Load(styleContext);
						styles.Add(style);
					}
				}
			}

			// Assigned only after parsing succeeds, so a load that throws keeps the previous
			// values.
			this._ShapeType=shapeType;
			this._Styles=styles;
		}
		
		public ecv_GeometryType ShapeType
		{
			get 
			{
				return this._ShapeType; 
			}
		}

		public StyleCollection Styles
		{
			get 
			{
				return this._Styles; 
			}
		}

		#region member fields

		private ecv_GeometryType _ShapeType;
		private StyleCollection _Styles;

		#endregion
	}
}
