using System;
using System.Collections;
using RenmeLix.Analysis;
using RenmeLix.Utility;

namespace RenmeLix.AnalysisUI
{
		/// <summary>
		/// Provides an bindable access to layer attributes
		/// </summary>
		internal class AttributeList:BindingListBase
		{
			public AttributeList():this(null)
			{
			}

			/// <summary>
			/// Constructor that populates a bindable colleciton of attributes in the manner described
			/// </summary>
			/// <param name="values">An ArrayList of Attribute objects</param>
			public AttributeList(ICollection values):base()
			{
				// This must be set before items are added, because AddComponent and FilterList
				// build items from it.
				this._listItemType = typeof(AttributeListItem);
				if(values == null)
				{
					return;
				}
				lock(values)
				{
					foreach(ICVAttribute i in values)
					{
						// Blob, geometry and any other unlisted field types are left out, both
						// here and in AddComponent.
						if(DisplayAttribute(i))
						{
							InnerList.Add(new AttributeListItem(i));
						}
					}
				}
			}

			/// <summary>
			/// A single rule for which fields are shown, used by both the constructor and
			/// AddComponent so the two always agree.
			/// </summary>
			private bool DisplayAttribute(ICVAttribute attribute)
			{
				return (attribute.FieldProps.DataType == ecv_FieldType.Date ||
					attribute.FieldProps.DataType == ecv_FieldType.Single ||
					attribute.FieldProps.DataType == ecv_FieldType.Double ||
					attribute.FieldProps.DataType == ecv_FieldType.SmallInteger ||
					attribute.FieldProps.DataType == ecv_FieldType.Integer ||
					attribute.FieldProps.DataType == ecv_FieldType.OID ||
					attribute.FieldProps.DataType == ecv_FieldType.String);
			}

			/// <summary>
			/// Adds an attribute to the list if and only if the attribute is of a supporter type
			/// </summary>
			/// <param name="item">An ICVAttribute</param>
			/// <returns>The IComponentListItem that was created if the attribute is supported.
			/// null if the attribute is not supported</returns>
			override public IComponentListItem AddComponent(ICVAnalysisComponent item)
			{
				// Anything that is not an ICVAttribute is rejected with null, the same result as a
				// duplicate or an unsupported field type.
				ICVAttribute attribute = item as ICVAttribute;
				if(attribute == null)
				{
					return null;
				}
				if(DisplayAttribute(attribute))
				{
					return base.AddComponent(item);
				}

				return null;
			}
		}
}
