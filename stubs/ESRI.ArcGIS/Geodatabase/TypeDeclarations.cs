// Stand-in for the ArcObjects API (ESRI.ArcGIS.Geodatabase): the types part 004 uses, with the members
// its callers use; a plain working replacement written from the callers, not the real library.
using System;
using System.Collections.Generic;

namespace ESRI.ArcGIS.Geodatabase
{
    public partial interface IRow
    {
    }

    public partial interface IRowBuffer
    {
    }

    public partial interface IRowEdit
    {
    }

    public partial interface IRowChanges
    {
    }

    public partial interface IFeature
    {
    }

    public partial interface IFeatureBuffer
    {
    }

    public partial interface ITable
    {
    }

    public partial interface IFeatureClass
    {
    }

    public partial interface IObjectClass
    {
    }

    public partial interface IClass
    {
    }

    public partial interface IClassSchemaEdit
    {
    }

    public partial interface IDataset
    {
    }

    public partial interface IDatasetName
    {
    }

    public partial interface IDatasetComponent
    {
    }

    public partial interface IEnumDataset
    {
    }

    public partial interface IEnumDatasetName
    {
    }

    public partial interface IFeatureDataset
    {
    }

    public partial interface IWorkspace2
    {
    }

    public partial interface IWorkspaceEdit
    {
    }

    public partial interface IWorkspaceEdit2
    {
    }

    public partial interface IWorkspaceFactory
    {
    }

    public partial interface IFeatureWorkspace
    {
    }

    public partial interface IWorkspaceName
    {
    }

    public partial class WorkspaceNameClass
    {
    }


    public partial interface IFeatureClassName
    {
    }

    public partial class FeatureClassNameClass
    {
    }

    public partial interface ITableName
    {
    }

    public partial class TableNameClass
    {
    }

    public partial class FeatureDatasetNameClass
    {
    }


    public partial interface IField
    {
    }

    public partial interface IFieldEdit
    {
    }

    public partial class FieldClass
    {
    }


    public partial interface IFields
    {
    }

    public partial interface IFieldsEdit
    {
    }

    public partial class FieldsClass
    {
    }


    public partial interface IFieldChecker
    {
    }

    public partial class FieldCheckerClass
    {
    }

    public partial interface IFieldError
    {
    }

    public partial interface IEnumFieldError
    {
    }

    public partial interface IIndex
    {
    }

    public partial interface IIndexEdit
    {
    }

    public partial class IndexClass
    {
    }


    public partial interface IIndexes
    {
    }

    public partial interface IIndexesEdit
    {
    }

    public partial interface IEnumIndex
    {
    }

    public partial interface ICursor
    {
    }

    public partial interface IFeatureCursor
    {
    }

    public partial interface IQueryFilter
    {
    }

    public partial class QueryFilterClass
    {
    }

    public partial interface ISpatialFilter
    {
    }

    public partial class SpatialFilterClass
    {
    }

    public partial class SpatialFilter : SpatialFilterClass { }

    public partial interface ISelectionSet
    {
    }

    public partial interface ISelectionSet2
    {
    }

    public partial interface ISchemaLock
    {
    }

    public enum esriFieldType
    {
        esriFieldTypeSmallInteger = 0,
        esriFieldTypeInteger = 1,
        esriFieldTypeSingle = 2,
        esriFieldTypeDouble = 3,
        esriFieldTypeString = 4,
        esriFieldTypeDate = 5,
        esriFieldTypeOID = 6,
        esriFieldTypeGeometry = 7,
        esriFieldTypeBlob = 8,
        esriFieldTypeRaster = 9,
        esriFieldTypeGUID = 10,
        esriFieldTypeGlobalID = 11,
        esriFieldTypeXML = 12,
    }

    /// <summary>
    /// Only some dataset types are declared here; those present keep their ArcObjects numbers.
    /// </summary>
    public enum esriDatasetType
    {
        esriDTAny = 1,
        esriDTContainer = 2,
        esriDTGeo = 3,
        esriDTFeatureDataset = 4,
        esriDTFeatureClass = 5,
        esriDTTable = 10,
        esriDTRasterDataset = 12,
        esriDTRasterBand = 13,
        esriDTTin = 14,
        esriDTCadDrawing = 15,
        esriDTRasterCatalog = 16,
        esriDTNetworkDataset = 19,
    }

    /// <summary>
    /// Only the simple feature type is declared, and it is 0 here because it takes its place in the
    /// list, where in ArcObjects esriFTSimple is 1, so an integer stored or passed by real code
    /// does not map back.
    /// </summary>
    public enum esriFeatureType
    {
        esriFTSimple,
    }

    public enum esriSchemaLock
    {
        esriSharedSchemaLock = 1,
        esriExclusiveSchemaLock = 2,
    }

    /// <summary>
    /// These members are numbered 0 to 4 in the order written, unlike ArcObjects, where
    /// esriSpatialRelUndefined is 0 and esriSpatialRelIntersects is 1, so only the names carry
    /// over, not the numbers.
    /// </summary>
    public enum esriSpatialRelEnum
    {
        esriSpatialRelContains,
        esriSpatialRelEnvelopeIntersects,
        esriSpatialRelIntersects,
        esriSpatialRelUndefined,
        esriSpatialRelWithin,
    }

    public enum esriSelectionType
    {
        esriSelectionTypeIDSet = 1,
        esriSelectionTypeSnapshot = 2,
        esriSelectionTypeHybrid = 3,
    }

    public enum esriSelectionOption
    {
        esriSelectionOptionNormal = 1,
        esriSelectionOptionOnlyOne = 2,
        esriSelectionOptionEmpty = 3,
    }

    public enum esriSetOperation
    {
        esriSetUnion = 1,
        esriSetIntersection = 2,
        esriSetDifference = 3,
        esriSetSymDifference = 4,
    }

    public enum esriWorkspaceType
    {
        esriFileSystemWorkspace = 0,
        esriLocalDatabaseWorkspace = 1,
        esriRemoteDatabaseWorkspace = 2,
    }

    /// <summary>
    /// Numbered in the order written, so esriNoFieldError is 3 here but 0 in ArcObjects, and a test
    /// of the error type against zero for "no error" does not hold with this stub.
    /// </summary>
    public enum esriFieldNameErrorType
    {
        esriDuplicatedFieldName,
        esriInvalidCharacter,
        esriInvalidFieldNameLength,
        esriNoFieldError,
        esriSQLReservedWord,
    }

    public enum esriTableNameErrorType
    {
        esriTableInvalidCharacter,
        esriTableInvalidStartingCharacter,
        esriTableNameNoError,
        esriTableSQLReservedWord,
    }

    public enum esriSQLSpecialCharacters
    {
        esriSQL_DelimitedIdentifierPrefix,
        esriSQL_DelimitedIdentifierSuffix,
    }

    public partial interface ISQLSyntax
    {
    }

    public partial interface IFeatureDataConverter
    {
    }

    public partial class FeatureDataConverterClass
    {
    }

    public partial interface IFeatureProgress_Event
    {
    }

    public partial interface IEnumInvalidObject
    {
    }

    public partial interface IInvalidObjectInfo
    {
    }

    public partial class GeoDBDataTransferClass
    {
    }

    public partial interface IEnumNameMapping
    {
    }

    public partial interface IGeoDatabaseBridge2
    {
    }

    public partial class GeoDatabaseHelperClass
    {
    }

    public partial interface IGeodatabaseRelease
    {
    }

    public partial interface IDatabaseCompact
    {
    }

    public partial interface IScratchWorkspaceFactory
    {
    }

    public partial interface IValidNames
    {
    }

    public partial interface IObjectClassSchemaEvents_Event
    {
    }

    public delegate void IObjectClassSchemaEvents_OnAddFieldEventHandler(string fieldName);

    public delegate void IObjectClassSchemaEvents_OnDeleteFieldEventHandler(string fieldName);

    public partial interface IEnumIDs
    {
    }

    public partial interface ITableSort
    {
    }

    public partial class TableSortClass
    {
    }

    public partial interface IGeometryDef
    {
    }

    public partial interface IGeometryDefEdit
    {
    }

    public partial class GeometryDefClass
    {
    }


    public partial interface IRasterDataset
    {
    }

    public partial interface IRaster
    {
    }

    public partial interface IRaster2
    {
    }

    public partial interface IRasterProps
    {
    }

    public partial interface IRasterBandCollection
    {
    }

    public partial interface ITin
    {
    }

    public partial interface IDENetworkDataset
    {
    }

    public partial interface INetworkDataset
    {
    }

    public partial interface INetworkAttribute
    {
    }

    public partial interface INetworkDatasetName
    {
    }

    public partial class NetworkDatasetNameClass
    {
    }

    /// <summary>
    /// In ArcObjects esriNADTInteger is 0 and esriNADTBoolean is 3; here the order, and with it
    /// each number, is the reverse.
    /// </summary>
    public enum esriNetworkAttributeDataType
    {
        esriNADTBoolean,
        esriNADTDouble,
        esriNADTFloat,
        esriNADTInteger,
    }

    public partial interface IGeoDataset
    {
    }

    public partial interface IEnumGeometryBind
    {
    }

    public partial class EnumFeatureGeometryClass
    {
    }

    public partial class TinNameClass
    {
    }
}
