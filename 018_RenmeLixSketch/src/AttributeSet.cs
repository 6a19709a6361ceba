using System;
using System.Collections.Generic;
using ESRI.ArcGIS.Geodatabase;

namespace RenmeLix.Sketch
{
	/// <summary>
	/// The field values of a style, by field name, each with a flag telling whether the style
	/// includes it (writes it into features and templates).
	/// </summary>
	public class AttributeSet : PropertySet
	{
		private Dictionary<string, bool> _IncludeField = new Dictionary<string, bool>();

		public Dictionary<string, bool> IncludeField
		{
			get { return _IncludeField; }
		}

		public void Clear()
		{
			foreach (string name in Names)
				RemoveProperty(name);
			_IncludeField.Clear();
		}

		/// <summary>
		/// Takes every editable field value of the record that is not null, each one included.
		/// Geometry, object id, blob and raster fields are left out.
		/// </summary>
		public void LoadFromRecord(IRow row)
		{
			IField field;
			object value;
			for (int i = 0; i < row.Fields.FieldCount; i++)
			{
				field = row.Fields.get_Field(i);
				switch (field.Type)
				{
					case esriFieldType.esriFieldTypeGeometry:
					case esriFieldType.esriFieldTypeOID:
					case esriFieldType.esriFieldTypeBlob:
					case esriFieldType.esriFieldTypeRaster:
						continue;
				}
				value = row.get_Value(i);
				if (value == null || Convert.IsDBNull(value))
					continue;
				SetProperty(field.Name, value);
				_IncludeField[field.Name] = true;
			}
		}

		/// <summary>
		/// Writes the included values into the fields of the same name; fields the record lacks are skipped.
		/// </summary>
		public void Apply(IRowBuffer row)
		{
			int index;
			foreach (string name in Names)
			{
				if (!_IncludeField.ContainsKey(name) || !_IncludeField[name])
					continue;
				index = row.Fields.FindField(name);
				if (index >= 0)
					row.set_Value(index, this[name]);
			}
		}

		public override void Save(XmlSerializeContext context)
		{
			base.Save(context);
			foreach (XmlSerializeContext folder in context.GetAllFolders())
				folder.AddAttribute("include", (_IncludeField.ContainsKey(folder.Name) && _IncludeField[folder.Name]).ToString());
		}

		public override void Load(XmlSerializeContext context)
		{
			base.Load(context);
			_IncludeField.Clear();
			foreach (XmlSerializeContext folder in context.GetAllFolders())
				_IncludeField[folder.Name] = bool.Parse(folder.GetAttribute("include", "False"));
		}
	}
}
