using System;
using System.Collections.Generic;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Geometry;
using ESRI.ArcGIS.esriSystem;
using ESRI.ArcGIS.Carto;

namespace RenmeLix.Sketch
{
    /// <summary>
    /// This class is used to create temporary features not associated with creation on the map.
    /// Will hold feature values until feature are deemed valid and are ready to be 
    /// either inserted or updated into the active workspace.
    /// </summary>
    public class EditFeature : IFeature
    {
        private IGeometry _Shape = null;
        private IGeometry _OrigShape = null;
        private System.Object[] _Values = null;
        private int _OID;
        private IFeatureLayer _Layer = null;

        /// <summary>
        /// Initialize the class
        /// </summary>
        public EditFeature(IFeatureLayer layer)
        {
            SetLayer(layer);
        }

        /// <summary>
        /// Initialize the class and sets the Values and shape from feature
        /// </summary>
        /// <param name="feature"></param>
        public EditFeature(IFeatureLayer layer, IFeature feature)
        {
            SetLayer(layer);
            SetValues(feature);
        }

        /// <summary>
        /// Initialize the class and sets the Values and shape from features.
        /// </summary>
        /// <param name="features"></param>
        public EditFeature(IFeatureLayer layer, System.Collections.ICollection features)
        {
            SetLayer(layer);
            SetValues(features);
        }

        /// <summary>
        /// The value array is sized from the layer's field count. This must run before any
        /// SetValues call, and SetValues assumes the source features share the layer's field
        /// layout.
        /// </summary>
        public void SetLayer(IFeatureLayer layer)
        {
            _Layer = layer;
            _Values = new object[((ITable)layer).Fields.FieldCount];
        }

        /// <summary>
        /// Set the Feature as well as the shape and values.
        /// </summary>
        /// <param name="feature"></param>
        public void SetValues(IFeature feature)
        {
            if (feature == null)
            {
                ClearValues();
                return;
            }

            // ShapeCopy keeps an unchanged original, while Shape holds the live geometry that
            // edits will replace.
            _OrigShape = feature.ShapeCopy;
            _Shape = feature.Shape;
            // An OID of -1 marks a row without an object id; HasOID depends on this.
            _OID = feature.HasOID ? feature.OID : -1;

            for (int i = 0; i < feature.Fields.FieldCount; i++)
                _Values[i] = feature.get_Value(i);
        }

        /// <summary>
        /// Set the Feature as well as the shape and values.  Only handle single feature
        /// and switches Multiple values to null
        /// </summary>
        /// <param name="features"></param>
        public void SetValues(System.Collections.ICollection features)
        {
            if (features.Count < 1)
            {
                ClearValues();
                return;
            }

            // A single feature is copied directly. The foreach is needed only because ICollection
            // has no indexer.
            if (features.Count == 1)
            {
                foreach (IFeature feature in features)
                {
                    SetValues(feature);
                    return;
                }
            }

            //go here if there multiple features selected 
            //set all of the values to common  or null

            int fieldCount = 1;
            foreach (IFeature feature in features)
            {
                fieldCount = feature.Fields.FieldCount;
                break;
            }


            // Merged values have no single shape or id, so these are cleared.
            _Shape = null;
            _OrigShape = null;
            _OID = -1;

            object commonValue;
            object currentValue;
            for (int i = 0; i < fieldCount; i++)
            {
                // Each field keeps a value only if every feature agrees on it, compared by string
                // form; any difference makes it DBNull. For example, values 5, 5 and 7 give
                // DBNull, while 5 and "5" count as equal. Because a null from get_Value resets the
                // running value, a null followed by 3 is treated as common and yields 3.
                commonValue = null;
                foreach (IFeature feature in features)
                {

                    currentValue = feature.get_Value(i);

                    if (commonValue == null)
                        commonValue = currentValue;

                    // The comparison is skipped only when both values are DBNull.
                    if (!(Convert.IsDBNull(currentValue) && Convert.IsDBNull(commonValue)))
                    {
                        if ((Convert.ToString(currentValue) != Convert.ToString(commonValue)))
                        {
                            commonValue = DBNull.Value;
                            break;
                        }
                    }
                }

                _Values[i] = commonValue;
            }
        }

        /// <summary>
        /// Clear values to default empty
        /// </summary>
        public void ClearValues()
        {
            // Clearing stores empty strings rather than nulls in every field slot.
            for (int i = 0; i < _Values.Length; i++)
                _Values[i] = "";

            _Shape = null;
            _OrigShape = null;
            _OID = -1;
        }

        public IGeometry OriginalShape
        {
            get { return _OrigShape; }
        }

#region IFeature Members

        public ESRI.ArcGIS.Geometry.IGeometry ShapeCopy
        {
            get { return (IGeometry)((IClone)_Shape).Clone(); }
        }

#endregion

#region IRowBuffer Members

        public void set_Value(int Index, object Value)
        {
            _Values[Index] = Value;
        }

#endregion

#region IRow Members

        public int OID
        {
            get { return _OID; }
        }

        /// <summary>
        /// When the edited shape is missing or empty, the original shape is returned instead.
        /// </summary>
        public ESRI.ArcGIS.Geometry.IGeometry Shape
        {
            get
            {
                if (_Shape == null || _Shape.IsEmpty)
                    return _OrigShape;
                else
                    return _Shape;
            }
            set
            {
                _Shape = value;
            }
        }

        /// <summary>
        /// Extent reads _Shape directly, with no fallback to the original, so it throws after a
        /// merge of several features that left _Shape null.
        /// </summary>
        public ESRI.ArcGIS.Geometry.IEnvelope Extent
        {
            get { return _Shape.Envelope; }
        }

        public ESRI.ArcGIS.Geodatabase.IFields Fields
        {
            get { return ((ITable)_Layer).Fields; }
        }

#endregion

#region IObject Members

        public void Delete()
        {
        }

        public ESRI.ArcGIS.Geodatabase.esriFeatureType FeatureType
        {
            get { return _Layer.FeatureClass.FeatureType; }
        }

        public ESRI.ArcGIS.Geodatabase.IObjectClass Class
        {
            get { return _Layer.FeatureClass; }
        }

#endregion

#region IRowBuffer Members

        public ESRI.ArcGIS.Geodatabase.ITable Table
        {
            get { return ((ITable)_Layer.FeatureClass); }
        }

#endregion

        public ESRI.ArcGIS.Carto.IFeatureLayer Layer
        {
            get { return _Layer; }
        }

        /// <summary>
        /// The geometry field always returns the current Shape; the stored value in that slot is
        /// ignored.
        /// </summary>
        public object get_Value(int Index)
        {
            esriFieldType eType = ((ITable)_Layer).Fields.get_Field(Index).Type;

            if (eType == esriFieldType.esriFieldTypeGeometry)
                return this.Shape;
            else
                return _Values[Index];
        }

        public bool HasOID
        {
            get { return _OID >= 0; }
        }

        public void Store()
        {
        }
    }

}
