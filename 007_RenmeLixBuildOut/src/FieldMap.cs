using ESRI.ArcGIS.Geodatabase;

namespace RenmeLix.BuildOut
{
    /// <summary>
    /// One field of a build-out object class as the schema describes it.
    /// </summary>
    public class FieldMap
    {
        public FieldMap(string sName, string sAlias, string sModel, esriFieldType eType, object oDefault, string sDomain)
        {
            Name = sName; AliasName = sAlias; ModelName = sModel; FieldType = eType; DefaultValue = oDefault; DomainName = sDomain;
        }

        public string Name { get; }
        public string AliasName { get; }
        public string ModelName { get; }
        public esriFieldType FieldType { get; }
        public object DefaultValue { get; }
        public string DomainName { get; }

        /// <summary>The field of an imported table this field is read from (import dialog).</summary>
        public string MappedName { get; set; }
    }
}
