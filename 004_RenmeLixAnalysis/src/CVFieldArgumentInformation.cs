/*
 * Describes which attribute fields a formula argument accepts, where the field must come from the
 * layer given by another argument. Each constructor fills one list of allowed field types: from a
 * single type, from a set implied by a formula return type, or from a caller's collection. IsValid
 * then checks a candidate, either an ICVAttribute or a geodatabase IField, against that list.
 */
using System;
using System.Collections;
using ESRI.ArcGIS.Geodatabase;

namespace RenmeLix.Analysis
{
	public class CVFieldArgumentInformation : CVArgumentInformation
	{

		/// <summary>
		/// Holds boxed ecv_FieldType values; IsValid tests membership with Contains, which compares
		/// them by enum value.
		/// </summary>
		private ArrayList _FieldTypes;

		public CVFieldArgumentInformation(int iLayerArg, ecv_FieldType FieldType) : this(iLayerArg, new ecv_FieldType[]{FieldType}) {}

		/// <summary>
		/// A return type with no matching case leaves the list empty, so IsValid then rejects every
		/// field; Value accepts the Number types plus String.
		/// </summary>
		public CVFieldArgumentInformation(int iLayerArg, ecv_FormulaReturnType ReturnType) : base(iLayerArg, ecv_ArgumentDependType.FieldOf) {
			_ComponentType = ecv_ComponentType.Attribute;
			_FieldTypes = new ArrayList();

			switch(ReturnType) {

				case ecv_FormulaReturnType.Boolean:
					_FieldTypes.AddRange(
						new ecv_FieldType[] { 
							ecv_FieldType.Integer,
							ecv_FieldType.SmallInteger 
						}
						);
					break;
				case ecv_FormulaReturnType.Date:
					_FieldTypes.Add(ecv_FieldType.Date);
					break;
				case ecv_FormulaReturnType.Number:
					_FieldTypes.AddRange(
						new ecv_FieldType[] { 
							ecv_FieldType.Integer,
							ecv_FieldType.SmallInteger,
							ecv_FieldType.Single,
							ecv_FieldType.Double,
							ecv_FieldType.OID
						}
						);
					break;
				case ecv_FormulaReturnType.Object:
					_FieldTypes.AddRange(
						new ecv_FieldType[] { 
							ecv_FieldType.Blob,
							ecv_FieldType.Date,
							ecv_FieldType.Double, 
							ecv_FieldType.Geometry,
							ecv_FieldType.Integer,
							ecv_FieldType.OID,
							ecv_FieldType.Single,
							ecv_FieldType.SmallInteger,
							ecv_FieldType.String
						}
						);
					break;
				case ecv_FormulaReturnType.Shape:
					_FieldTypes.Add(ecv_FieldType.Geometry);
					break;
				case ecv_FormulaReturnType.String:
					_FieldTypes.Add(ecv_FieldType.String);
					break;
				case ecv_FormulaReturnType.Value:
					_FieldTypes.AddRange(
						new ecv_FieldType[] { 
							ecv_FieldType.Integer,
							ecv_FieldType.SmallInteger,
							ecv_FieldType.Single,
							ecv_FieldType.Double,
							ecv_FieldType.OID,
							ecv_FieldType.String
						}
					);				
					break;
			}
		}

		public CVFieldArgumentInformation(int iLayerArg, ICollection FieldTypes) : base(iLayerArg, ecv_ArgumentDependType.FieldOf) {
			_ComponentType	= ecv_ComponentType.Attribute;
			// Copies the caller's elements, so later changes to that collection do not alter the
			// allowed types.
			_FieldTypes		= new ArrayList(FieldTypes);
		}

		public override bool IsValid(object obj)
		{
			if(obj is ICVAttribute) {
				ICVAttribute Attribute = (ICVAttribute)obj;

				if(_FieldTypes.Contains(Attribute.DataType))
					return true;
			}
			else if(obj is IField) {
				IField Field = (IField)obj;

				// Turns the geodatabase type name into an ecv_FieldType name, e.g.
				// esriFieldTypeDouble becomes Double; the IsDefined check keeps Enum.Parse from
				// throwing on names with no counterpart.
				string Name = Field.Type.ToString().Replace("esriFieldType", "");
				if(Enum.IsDefined(typeof(ecv_FieldType), Name) && _FieldTypes.Contains(Enum.Parse(typeof(ecv_FieldType), Name)))
					return true;
			}

			// If the object is not a valid field return false
			return false;
		}
}
}
