/*
 * Creates a geodatabase object class from collected table settings. The constructor seeds the
 * inherited field collection with an OID field and the object CLSID. Fields_Add folds any later
 * OID field into that one. CreateObjectClass either opens a workspace name or takes a feature
 * workspace, then calls CreateTable.
 */
using System;
using ESRI.ArcGIS.esriSystem;
using ESRI.ArcGIS.Geodatabase;

namespace RenmeLix.BuildOut
{
	/// <summary>
	/// This class creates an object class
	/// </summary>
	public class ObjectClassCreator : ClassCreator, IObjectClassCreator
	{
		/// <summary>
		/// Single OID field, added to _Fields in the constructor; OIDFieldName and Fields_Add edit
		/// it instead of adding another.
		/// </summary>
		protected IFieldEdit _OIDField;
		public ObjectClassCreator()
		{
			_OIDField = new Field();
			_OIDField.Name = "OID";			
			_OIDField.AliasName = "Object ID";
			_OIDField.Type = esriFieldType.esriFieldTypeOID;
  			((IFieldsEdit)_Fields).AddField( _OIDField );
			
			_CLSID = new UIDClass();
			_CLSID.Value = "esriGeoDatabase.Object";

		}

		public string OIDFieldName
		{
			set { _OIDField.Name = value; }
			get { return _OIDField.Name; }
		}

		public IObjectClass CreateObjectClass( IWorkspaceName aWkspName)
		{
			object objWkspOpen = null;
			try
			{
				// Failing to open, or opening a workspace that is not a feature workspace, raises
				// InvalidWorkspaceNameException.
				objWkspOpen = (object)((IName)aWkspName).Open();
			}
			catch( Exception )
			{
                throw new InvalidWorkspaceNameException();
			}

			IFeatureWorkspace FWksp = null; ;
			if( objWkspOpen is IFeatureWorkspace ) FWksp = (IFeatureWorkspace)objWkspOpen; 
			else throw new InvalidWorkspaceNameException();

			try
			{
				// Exceptions from creation are dropped, and null is returned below.
				return CreateObjectClass(FWksp);
			}
			catch(Exception )
			{
			}
			finally
			{
				// Both references point at the same COM object, so that object is released once
				// here.
				if(objWkspOpen!=null)
				{
					System.Runtime.InteropServices.Marshal.ReleaseComObject (objWkspOpen);
					objWkspOpen = null;
					FWksp = null;
				}
				if(FWksp!=null)
				{
					System.Runtime.InteropServices.Marshal.ReleaseComObject (FWksp);
					FWksp=null;
				}
			}
			return null;
		}


		public IObjectClass CreateObjectClass(IFeatureWorkspace aFWksp)
		{
            IObjectClass pOC = null;
            try
            {
                pOC = (IObjectClass)aFWksp.CreateTable(_sName, _Fields, _CLSID, _EXTCLSID, _ConfigurationKeywords);

                // If the alias change throws, pOC is already set, so the class is returned without
                // its alias.
                if (_sAliasName != "")
                {
                    ((IClassSchemaEdit)pOC).AlterAliasName(_sAliasName);
                }
            }
			catch( Exception )
			{
			}
		    finally
		    {
		        aFWksp = null;
		    }
			return pOC;

		}

		protected override int Fields_Add( IField aField )
		{
			int index;
			// OID fields are not appended: their name and alias go onto _OIDField, and 0 is
			// returned as the index.
			if( aField.Type == esriFieldType.esriFieldTypeOID )
			{
				try
				{
					_OIDField.Name = aField.Name;
					_OIDField.AliasName = aField.AliasName;
					index = 0;
				}
				catch( Exception e )
				{
					throw new Exception("Can't Modify OID Field", e);
				}
				return index;
			}
			return base.Fields_Add( aField );
		}
	}
}
