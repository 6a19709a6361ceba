/*
 * Builds a geodatabase feature class from the field set held by ObjectClassCreator. The
 * constructor adds a SHAPE geometry field of point type with an unknown coordinate system.
 * Properties then change the geometry type, spatial reference, shape field name, feature type and
 * target dataset before CreateFeatureClass runs. The workspace-name overload opens the workspace
 * and delegates to the feature-workspace overload, which creates the class in a dataset or at the
 * workspace root and then sets its alias.
 */
using System;
using System.Runtime.InteropServices;

using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.esriSystem;
using ESRI.ArcGIS.Geometry;

namespace RenmeLix.BuildOut {
	public class FeatureClassCreator : ObjectClassCreator, IFeatureClassCreator {
		/// <summary>
		/// The only geometry field. GeometryType and SpatialReference edit its GeometryDef in
		/// place, so they must be set before creation.
		/// </summary>
		protected IFieldEdit _ShapeField;
		protected esriFeatureType _FeatureType;
		/// <summary>
		/// An empty name means the class is created directly in the workspace rather than inside a
		/// feature dataset.
		/// </summary>
		protected string _FeatureDataSetName;

		public FeatureClassCreator() {
			IGeometryDefEdit pGeomDef = new GeometryDefClass();
			pGeomDef.GeometryType = esriGeometryType.esriGeometryPoint;
			pGeomDef.SpatialReference = new UnknownCoordinateSystemClass();

			_ShapeField = new FieldClass();
			_ShapeField.Name = "SHAPE";
			_ShapeField.AliasName = "Shape";
			_ShapeField.Type = esriFieldType.esriFieldTypeGeometry;
			_ShapeField.GeometryDef = (IGeometryDef)pGeomDef;

			((IFieldsEdit)_Fields).AddField((IField)_ShapeField);

			// The class ID given to the new feature class, marking its rows as plain features.
			_CLSID = new UIDClass();
			_CLSID.Value = "esriGeoDatabase.Feature";
			_FeatureDataSetName = "";

			//by default creating a simple feature class
			_FeatureType = esriFeatureType.esriFTSimple;
		}

		/// <summary>
		/// A failure to open the name, or a workspace that is not a feature workspace, becomes
		/// InvalidWorkspaceNameException. A creation failure arrives already wrapped by the other
		/// overload and is wrapped once more here.
		/// </summary>
		public IFeatureClass CreateFeatureClass(IWorkspaceName aWkspName) {
			object oWksp = null;
			try {
				oWksp = ((IName)aWkspName).Open();
			} catch (Exception) {
				throw new InvalidWorkspaceNameException();
			}

			IFeatureWorkspace pFeatureWrkSpace = null;
			if (oWksp is IFeatureWorkspace) {
				pFeatureWrkSpace = (IFeatureWorkspace)oWksp;
			} else {
				throw new InvalidWorkspaceNameException();
			}

			try {
				return CreateFeatureClass(pFeatureWrkSpace);
			}
			catch (Exception e) {
				throw new Exception("Can't Create Feature Class: " + _sName, e);
			} finally {
				// pFeatureWrkSpace is the same COM object as oWksp, so it is nulled here, which
				// keeps the second block from releasing that object twice.
				if (oWksp != null) {
					Marshal.ReleaseComObject(oWksp);
					oWksp = null;
					pFeatureWrkSpace = null;
				}

				if (pFeatureWrkSpace != null) {
					Marshal.ReleaseComObject(pFeatureWrkSpace);
					pFeatureWrkSpace = null;
				}
			}
		}

		public IFeatureClass CreateFeatureClass(IFeatureWorkspace aFWksp) {
			IFeatureClass pClass = null;
			try {
				// The dataset must already exist; a null result is turned into an exception naming
				// the dataset.
				if (_FeatureDataSetName != "") {
					IFeatureDataset pDataSet = aFWksp.OpenFeatureDataset(_FeatureDataSetName);
					if (pDataSet == null) {
						throw new Exception("Invalid Feature Dataset: " + _FeatureDataSetName);
					}

					pClass = pDataSet.CreateFeatureClass(_sName, _Fields,
						                                 _CLSID, _EXTCLSID,
						                                 _FeatureType,
						                                 _ShapeField.Name,
						                                 _ConfigurationKeywords);
				} else {
					pClass = aFWksp.CreateFeatureClass(_sName, _Fields,
						                               _CLSID, _EXTCLSID,
						                               _FeatureType,
						                               _ShapeField.Name,
						                               _ConfigurationKeywords);
				}

				// The alias is applied after creation through the schema-edit interface and is
				// skipped when empty.
				if (_sAliasName != "") {
					((IClassSchemaEdit)pClass).AlterAliasName(_sAliasName);
				}
			}
			catch (Exception e) {
				throw new Exception("Can't Create Feature Class: " + _sName, e);
			}

			return pClass;
		}

		#region IFeatureClassCreator Members

		public esriGeometryType GeometryType {
			get {
				return _ShapeField.GeometryDef.GeometryType;
			}
			set {
				((IGeometryDefEdit)(_ShapeField.GeometryDef)).GeometryType = value;
			}
		}
		
		public esriFeatureType FeatureType {
			get {
				return _FeatureType;
			}
			set {
				_FeatureType = value;
			}
		}

		public string FeatureDatasetName {
			get {
				return _FeatureDataSetName;
			}
			set {
				_FeatureDataSetName = value;
			}
		}

		public string ShapeFieldName {
			get {
				return _ShapeField.Name;
			}
			set {
				_ShapeField.Name = value;
			}
		}

		public ISpatialReference SpatialReference {
			get {
				return _ShapeField.GeometryDef.SpatialReference;
			}
			set {
				((IGeometryDefEdit)(_ShapeField.GeometryDef)).SpatialReference = value;
			}
		}

		#endregion

		/// <summary>
		/// A geometry field is never added a second time: only its name and alias are copied onto
		/// the existing SHAPE field, which keeps its GeometryDef, and 1 is returned as the index.
		/// Every other field goes to the base class.
		/// </summary>
		protected override int Fields_Add(IField aField) {
			int ndx;

			if (aField.Type == esriFieldType.esriFieldTypeGeometry) {
				try {
					_ShapeField.Name = aField.Name;
					_ShapeField.AliasName = aField.AliasName;
	    			_ShapeField.GeometryDef = _ShapeField.GeometryDef;
					ndx = 1;
				}
				catch ( Exception e ) {
					throw new Exception("Can't Modify SHAPE Field", e);
				}
			} else {
				ndx = base.Fields_Add(aField);
			}

			return ndx;
		}
	}

	/// <summary>
	/// Raised with a fixed message whenever a workspace name cannot be opened as a feature
	/// workspace.
	/// </summary>
	public class InvalidWorkspaceNameException : Exception {
		const string MESSAGE_TEXT = "WorkspaceName failed to open" ;
		public InvalidWorkspaceNameException () : base(MESSAGE_TEXT) {}
	}
}
