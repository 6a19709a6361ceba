// Stand-in for the ArcObjects API (ESRI.ArcGIS.Geodatabase): evaluating a query definition of a stand-in workspace.
// It reads one table (Tables) with its where clause and gives the rows of the fields SubFields names ("*", a list,
// or DISTINCT(field, ...) for the distinct values), in a cursor of its own. Written from the callers, not the real
// library.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices;

namespace ESRI.ArcGIS.Geodatabase
{
    public partial class QueryDefClass
    {
        internal GdbWorkspace Workspace;

        private ICursor Run()
        {
            string[] tables = (Tables ?? "").Split(new[] { ',' }, StringSplitOptions.RemoveEmptyEntries).Select(t => t.Trim()).ToArray();
            if (tables.Length != 1) throw new COMException("A query definition of this workspace reads one table.", -2147216072);
            ITable source = Workspace.OpenTable(tables[0]);

            string sub = (SubFields ?? "").Trim();
            bool distinct = sub.StartsWith("DISTINCT", StringComparison.OrdinalIgnoreCase);
            if (distinct) sub = sub.Substring(8).Trim().TrimStart('(').TrimEnd(')');
            List<int> columns = new List<int>();
            if (sub == "" || sub == "*")
                columns.AddRange(Enumerable.Range(0, source.Fields.FieldCount));
            else
                foreach (string name in sub.Split(','))
                {
                    int i = source.FindField(name.Trim());
                    if (i < 0) throw new COMException("Field not found: " + name.Trim(), -2147219703);
                    columns.Add(i);
                }

            FieldsClass fields = new FieldsClass();
            foreach (int i in columns)
            {
                FieldClass f = FieldClass.From(source.Fields.get_Field(i));
                if (f.Type == esriFieldType.esriFieldTypeOID) f.Type = esriFieldType.esriFieldTypeInteger;
                fields.AddField(f);
            }
            fields.AddField(new FieldClass { Name = "QUERY_OID", Type = esriFieldType.esriFieldTypeOID, Editable = false, IsNullable = false, Required = true });
            GdbTable result = new GdbTable(Workspace, tables[0], fields);

            HashSet<string> seen = new HashSet<string>();
            ICursor cursor = source.Search(new QueryFilterClass { WhereClause = WhereClause ?? "" }, false);
            for (IRow row = cursor.NextRow(); row != null; row = cursor.NextRow())
            {
                object[] values = new object[columns.Count + 1];
                for (int k = 0; k < columns.Count; k++) values[k] = row.get_Value(columns[k]);
                if (distinct && !seen.Add(string.Join("\u0001", values.Take(columns.Count).Select(v => Convert.ToString(v)))))
                    continue;
                result.Rows[result.NextOid] = values;
                result.NextOid++;
            }
            return result.Search(null, false);
        }
    }
}
