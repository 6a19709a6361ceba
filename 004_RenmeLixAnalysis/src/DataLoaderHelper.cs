/*
 * Copies rows from a source table into the table behind an analysis layer, and clears rows from
 * that table. FieldMap pairs a source field with a target field by name or by index, and
 * FieldMapCollection.SetIndices resolves the names against both tables before any row is copied.
 * LoadDataToLayer reads each source row and copies its shape, projected when the spatial
 * references differ, together with its mapped values into a buffer. On a dynamic layer it inserts
 * that buffer once per scenario. ClearData deletes every row, or only one scenario's rows when a
 * scenario filter applies.
 */
using System;
using System.Collections.Generic;
using System.Collections;
using System.Windows.Forms;

using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Geometry;

using RenmeLix.BasicUI;
using RenmeLix.Utility;
using ESRI.ArcGIS.esriSystem;


namespace RenmeLix.Analysis
{
  /// <summary>
  /// Enumerates added layers in insertion order; adding a layer resets the position to the start.
  /// </summary>
  public class CVEnumLayers : ESRI.ArcGIS.Carto.IEnumLayer
   {
      private ArrayList _lyrSet = null;
      private int _position;

      public CVEnumLayers()
      {
        _lyrSet = new ArrayList();
        _position = 0;
      }

     public void AddLayer(ILayer layer)
      {
        // Null layers and layers already in the list are ignored.
        if (layer != null && !_lyrSet.Contains(layer))
        {
          _lyrSet.Add(layer);
        }
        _position = 0;
      }
#region IEnumLayer Members

      /// <summary>
      /// Returns the layer at the current position and advances. Past the end it throws a
      /// COMException with error code 1 instead of returning null, so callers must treat that as
      /// the end of the list.
      /// </summary>
      ILayer IEnumLayer.Next()
      {
        ILayer lyr = null;
        if (_position < _lyrSet.Count)
        {
            lyr = _lyrSet[_position] as ILayer;
        }
        _position++;
        if (lyr == null)
        {
          throw new System.Runtime.InteropServices.COMException("End of list",1);
        }
        return lyr;
      }

      void IEnumLayer.Reset()
      {
        _position = 0;
      }

      #endregion
    }

  public class DataLoaderHelper
  {
    /// <summary>
    /// Typed list of FieldMap. SetIndices must run against the source and target tables before the
    /// maps are used, as LoadDataToLayer does.
    /// </summary>
    public class FieldMapCollection : CollectionBase
    {
      public FieldMapCollection() : base() { }

      public int Add(DataLoaderHelper.FieldMap fldMap) { return List.Add(fldMap); }
      public bool Contains(DataLoaderHelper.FieldMap fldMap) { return List.Contains(fldMap); }

      public DataLoaderHelper.FieldMap this[int index]
      {
        get { return (DataLoaderHelper.FieldMap)List[index]; }
        set { List[index] = value; }
      }

      public new void Clear() { base.Clear(); }

      /// <summary>
      /// Name-built maps get their indices from FindField, which returns -1 for a missing field.
      /// Index-built maps have both names null and keep their preset indices. The target type is
      /// then read for any map with a valid target index, so a missing target field keeps index -1
      /// and the default String type.
      /// </summary>
      public void SetIndices(ITable sourceTable, ITable targetTable)
      {
        foreach (FieldMap fldMap in List)
        {
          if (fldMap.SourceField != null || fldMap.TargetField != null)
          {
            fldMap.TargetFieldIndex = targetTable.FindField(fldMap.TargetField);
            fldMap.SourceFieldIndex = sourceTable.FindField(fldMap.SourceField);
          }
          if (fldMap.TargetFieldIndex >= 0)
          {
            fldMap.TargetFieldType = targetTable.Fields.get_Field(fldMap.TargetFieldIndex).Type;
          }
        }

      }
    }

    public class FieldMap
    {
      private string _sourceField;
      private string _targetField;
      private int _srcFldIndx;
      private int _targetFldIndx;
      private esriFieldType _targetType;

      public FieldMap(string sourceField, string targetField)
      {
        _sourceField = sourceField;
        _targetField = targetField;
        _targetType = esriFieldType.esriFieldTypeString;
      }

      /// <summary>
      /// Index-built maps keep their indices in SetIndices, because both names are null; the
      /// target type is read there from the preset target index.
      /// </summary>
      public FieldMap(int sourceFieldIndex, int targetFieldIndex)
      {
        _srcFldIndx = sourceFieldIndex;
        _targetFldIndx = targetFieldIndex;
      }

      public string SourceField { get { return _sourceField; } }
      public string TargetField { get { return _targetField; } }

      public esriFieldType TargetFieldType
      {
        get { return _targetType; }
        set { _targetType = value; }
      }

      /// <summary>
      /// Marks both indices unset with -1, the only value FieldIndicesSet treats as unset.
      /// </summary>
      public void ClearFieldIndices()
      {
        _srcFldIndx = -1;
        _targetFldIndx = -1;
      }

      public int SourceFieldIndex
      {
        get { return _srcFldIndx; }
        set { _srcFldIndx = value; }
      }

      public int TargetFieldIndex
      {
        get { return _targetFldIndx; }
        set { _targetFldIndx = value; }
      }

      /// <summary>
      /// True only when neither index is -1; LoadDataToLayer skips any map for which this is false.
      /// </summary>
      public bool FieldIndicesSet
      {
        get { return (_srcFldIndx != -1 && _targetFldIndx != -1); }
      }
    }

    /// <summary>
    /// Deletes rows from the target layer's table. It deletes only rows whose scenario field equals
    /// scenario when scenario is not empty, the layer is dynamic and the field exists; otherwise it
    /// deletes every row.
    /// </summary>
    public static void ClearData(ICVLayer targetLayer, string scenario)
    {
      ITable tgtTable = ArcHelper.GetArcClassFromLayer(targetLayer) as ITable;
      IQueryFilter qFilt = null;
      ICursor cursor = null;

      if (scenario != "" && targetLayer.IsDynamic && tgtTable.FindField(AnalysisWorkspace.ScenarioFieldName) >= 0)
      {
        qFilt = new QueryFilterClass();
        // Single quotes are doubled for the SQL literal, so A'B becomes 'A''B'. A null scenario
        // passes the empty-string test and produces an empty literal.
        qFilt.WhereClause = AnalysisWorkspace.ScenarioFieldName + "='" + (scenario == null ? null : scenario.Replace("'", "''")) + "'";
      }

      try
      {
        // Recycling is off, so each row is a distinct object that can be held in the set until
        // deletion.
        cursor = tgtTable.Search(qFilt, false);
        IRow row = cursor.NextRow();
      ISet rowSet = new ESRI.ArcGIS.esriSystem.Set();
        
        while (row != null)
        {
                  rowSet.Add(row);
                  row = cursor.NextRow();
        }
        rowSet.Reset();

        // All collected rows are deleted with a single DeleteSet call made through the first row
        // in the set; Reset is needed so that Next returns that first row.
        if (rowSet.Count > 0)
        {
          ((IRowEdit)rowSet.Next()).DeleteSet(rowSet);
        }
      }
      catch (Exception ex)
      {
        throw ex;
      }
      finally
      {
        // The search cursor is released explicitly so that its COM resources are freed.
        if (cursor != null)
        {
          System.Runtime.InteropServices.Marshal.ReleaseComObject(cursor);
          cursor = null;
        }
      }

    }

    /// <summary>
    /// Copies every source row into the target layer's table and returns the number of rows
    /// inserted. Field indices are resolved first. A dynamic layer with a scenario field gets one
    /// copy of each row per scenario, so 200 source rows and 3 scenarios insert 600 rows.
    /// </summary>
    public static int LoadDataToLayer(ITable sourceTbl, ICVLayer targetLayer, List<string> scenarios, FieldMapCollection fieldMap)
    {
      ITable tgtTable = ArcHelper.GetArcClassFromLayer(targetLayer) as ITable;
      int scenarioFldIndx = -1;
      int numRowsInserted = 0;

      fieldMap.SetIndices(sourceTbl, tgtTable);

      if (targetLayer.IsDynamic)
      {
        scenarioFldIndx = tgtTable.FindField(Analysis.AnalysisWorkspace.ScenarioFieldName);
      }

      int totalRowCount = sourceTbl.RowCount(null);
      // Progress is shown only above 5000 rows and only when the progress monitor form is not
      // already visible: 5000 rows show nothing, while 5001 rows show a bar.
      bool showPB = (totalRowCount > 5000);
      if (showPB)
      {
        showPB = !RenmeLix.ProgressMonitor.ProgressMonitorForm.Instance.Visible;
        if (showPB)
        {
          RenmeLix.BasicUI.ProgressBar.ShowProgressBar("Load Local Data", "Loading data to layer " + targetLayer.Name + "...", 0, totalRowCount, false, false);
        }
      }

      ICursor tgtCursor = null;
      ICursor sourceCursor = null;

      try
      {
        bool bothAreSpatial = (tgtTable is IFeatureClass && sourceTbl is IFeatureClass);

        IGeometry2 geom;

        bool doProjection = false;
        ISpatialReference tgtSR = null;
        IGeoTransformation tform = null;
        esriTransformDirection tformDirection = esriTransformDirection.esriTransformForward;

        if (bothAreSpatial)
        {
          tgtSR = ((IGeoDataset)tgtTable).SpatialReference;
          // Whether to project is decided by comparing the factory codes of the two spatial
          // references.
          doProjection = ((IGeoDataset)tgtTable).SpatialReference.FactoryCode != ((IGeoDataset)sourceTbl).SpatialReference.FactoryCode;
        }

        // The insert cursor buffers rows, so rows may stay in memory until Flush. The source
        // cursor recycles its row object, which works here because each row is fully read before
        // the next one is fetched.
        tgtCursor = tgtTable.Insert(true);
        sourceCursor = sourceTbl.Search(null, true);

        IRow srcRow = sourceCursor.NextRow();
        while (srcRow != null)
        {
          IRowBuffer tgtRow = tgtTable.CreateRowBuffer();

          if (bothAreSpatial)
          {
            IFeature srcFeat = srcRow as IFeature;
            IFeatureBuffer tgtFeat = tgtRow as IFeatureBuffer;
            if (srcFeat != null && tgtFeat != null)
            {
              if (doProjection)
              {
                // ShapeCopy returns a separate geometry, so projecting it leaves the source
                // feature's shape unchanged.
                geom = srcFeat.ShapeCopy as IGeometry2;
                if (tform == null) { geom.Project(tgtSR); }
                else { geom.ProjectEx(tgtSR, tformDirection, tform, false, 0, 0); }
                tgtFeat.Shape = geom;
              }
              else
              {
                tgtFeat.Shape = srcFeat.ShapeCopy;
              }
            }
          }

          foreach (FieldMap field in fieldMap)
          {
            if (field.FieldIndicesSet)
            {
              // DBNull source values are not written, so the target field keeps the buffer's
              // default value.
              object fldVal = srcRow.get_Value(field.SourceFieldIndex);
              if (!Convert.IsDBNull(fldVal))
              {
                try
                {
                  // Values are converted to the target field's type, and other types pass through
                  // as read. A conversion or set failure only leaves that field unset; the row is
                  // still inserted.
                  switch (field.TargetFieldType)
                  {
                    case esriFieldType.esriFieldTypeDouble:
                      fldVal = Convert.ToDouble(fldVal);
                      break;
                    case esriFieldType.esriFieldTypeInteger:
                      fldVal = Convert.ToInt32(fldVal);
                      break;
                    case esriFieldType.esriFieldTypeSingle:
                      fldVal = Convert.ToSingle(fldVal);
                      break;
                    case esriFieldType.esriFieldTypeSmallInteger:
                      fldVal = Convert.ToInt16(fldVal);
                      break;
                    case esriFieldType.esriFieldTypeString:
                      fldVal = Convert.ToString(fldVal);
                      break;
                    case esriFieldType.esriFieldTypeDate:
                      break;
                    case esriFieldType.esriFieldTypeGeometry:
                      break;
                    case esriFieldType.esriFieldTypeBlob:
                      break;
                    case esriFieldType.esriFieldTypeRaster:
                      break;
                    case esriFieldType.esriFieldTypeOID:
                      break;
                    case esriFieldType.esriFieldTypeGUID:
                      break;
                    case esriFieldType.esriFieldTypeGlobalID:
                      break;
                    case esriFieldType.esriFieldTypeXML:
                      break;
                  }
                  tgtRow.set_Value(field.TargetFieldIndex,fldVal);
                }
                catch (Exception)
                {
                }
              }
            }
          }

          // The same buffer is inserted once per scenario with only the scenario field changed. An
          // empty scenarios list inserts nothing for this row.
          if (scenarioFldIndx != -1)
          {
            foreach (String scenario in scenarios)
            {
              tgtRow.set_Value(scenarioFldIndx, scenario);
              tgtCursor.InsertRow(tgtRow);
              numRowsInserted++;
            }
          }
          else
          {
            tgtCursor.InsertRow(tgtRow);
            numRowsInserted++;
          }

          if (showPB)
          {
            RenmeLix.BasicUI.ProgressBar.Instance.Increment();
          }

          srcRow = sourceCursor.NextRow();

        }

        // Flush writes any rows still held in the insert cursor's buffer.
        tgtCursor.Flush();

      }
      catch (Exception)
      {
        throw;
      }
      finally
      {
        // The progress bar is hidden and both cursors are released whether or not the copy failed.
        if (showPB)
        {
          RenmeLix.BasicUI.ProgressBar.HideProgressBar();
        }
        if (sourceCursor != null) { System.Runtime.InteropServices.Marshal.ReleaseComObject(sourceCursor); }
        if (tgtCursor != null) { System.Runtime.InteropServices.Marshal.ReleaseComObject(tgtCursor); }
      }
      return numRowsInserted;
    }
  }
}
