using System;
using ESRI.ArcGIS.Geodatabase;
using RenmeLix.Utility;

namespace RenmeLix.Analysis
{
	/// <summary>
	/// The properties of an attribute's field: name, type, length and the rest, taken from a
	/// geodatabase field or given, and turned back into a field to add to a table.
	/// ecv_FieldType has the values of esriFieldType.
	/// </summary>
	public class CVFieldProps : ICVFieldProps
	{
		private string _Name = "NewField";
		private string _AliasName = "";
		private ecv_FieldType _DataType = ecv_FieldType.Integer;
		private int _Length = 4;
		private int _Precision = 0;
		private int _Scale = 0;
		private bool _Editable = true;
		private bool _IsNullable = true;
		private bool _Required = false;
		private object _DefaultValue;

		/// <summary>
		/// The name is not checked here, so that any existing field can be described.
		/// </summary>
		public CVFieldProps(string FieldName, ecv_FieldType FieldType)
		{
			if (FieldName == null || FieldName == "")
				throw new ArcException("Field name can't be null string.", ecv_ErrorLevel.Critical);
			_Name = FieldName;
			_DataType = FieldType;
			// the length follows the type
			switch (_DataType)
			{
				case ecv_FieldType.String:
					_Length = 50;
					break;
				case ecv_FieldType.Date:
				case ecv_FieldType.Double:
					_Length = 8;
					break;
				case ecv_FieldType.Single:
				case ecv_FieldType.Integer:
				case ecv_FieldType.OID:
					_Length = 4;
					break;
				case ecv_FieldType.SmallInteger:
					_Length = 2;
					break;
			}
		}

		public CVFieldProps(IField field)
			: this(field.Name, (ecv_FieldType)(int)field.Type)
		{
			_AliasName = field.AliasName;
			_Length = field.Length;
			_Precision = field.Precision;
			_Scale = field.Scale;
			_Editable = field.Editable;
			_IsNullable = field.IsNullable;
			_Required = field.Required;
			_DefaultValue = field.DefaultValue;
		}

		public string Name
		{
			get { return _Name; }
		}

		/// <summary>
		/// Renames the field (e.g. without its schema prefix).
		/// </summary>
		public void SetName(string Name)
		{
			_Name = Name;
		}

		public ecv_FieldType DataType
		{
			get { return _DataType; }
		}

		/// <summary>
		/// Only a string field takes a new length; other types keep the length of their type.
		/// </summary>
		public int Length
		{
			get { return _Length; }
			set
			{
				if (_DataType == ecv_FieldType.String)
					_Length = value;
			}
		}

		public int Precision
		{
			get { return _Precision; }
			set { _Precision = value; }
		}

		public int Scale
		{
			get { return _Scale; }
			set { _Scale = value; }
		}

		public string AliasName
		{
			get { return _AliasName; }
			set { _AliasName = value; }
		}

		public bool Editable
		{
			get { return _Editable; }
			set { _Editable = value; }
		}

		public bool IsNullable
		{
			get { return _IsNullable; }
			set { _IsNullable = value; }
		}

		public bool Required
		{
			get { return _Required; }
			set { _Required = value; }
		}

		public object DefaultValue
		{
			get { return _DefaultValue; }
			set { _DefaultValue = value; }
		}

		/// <summary>
		/// A new geodatabase field with these properties.
		/// </summary>
		public IField ToIField()
		{
			IField field = new FieldClass();
			IFieldEdit fieldEdit = (IFieldEdit)field;
			fieldEdit.Name_2 = _Name;
			fieldEdit.Type_2 = (esriFieldType)(int)_DataType;
			if (_AliasName != null && _AliasName != "")
				fieldEdit.AliasName_2 = _AliasName;
			if (_DataType == ecv_FieldType.String)
				fieldEdit.Length_2 = _Length;
			fieldEdit.Precision_2 = _Precision;
			fieldEdit.Scale_2 = _Scale;
			fieldEdit.Editable_2 = _Editable;
			fieldEdit.IsNullable_2 = _IsNullable;
			fieldEdit.Required_2 = _Required;
			if (_DefaultValue != null)
				fieldEdit.DefaultValue_2 = _DefaultValue;
			return field;
		}

		/// <summary>
		/// Same name (ignoring case) and type.
		/// </summary>
		public bool Equals(CVFieldProps aFldProps)
		{
			if (_Name.ToLower() != aFldProps.Name.ToLower())
				return false;
			return _DataType == aFldProps.DataType;
		}
	}
}
