using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using ExcelDataReader;

namespace RenmeLix.ExcelUtil
{
	/// <summary>
	/// Reads the worksheets of an Excel workbook (.xls, .xlsx) into tables, with ExcelDataReader.
	/// </summary>
	public class ExcelFile : IDisposable
	{
		/// <summary>
		/// Lower-case extensions, with the leading dot that Path.GetExtension returns.
		/// </summary>
		public static readonly List<string> ExcelFileExtensions = new List<string>(new string[] { ".xls", ".xlsx" });

		private string _FileName;

		/// <summary>
		/// True when workbooks can be read on this machine; the reader is part of the assembly.
		/// </summary>
		public bool IsValid
		{
			get { return true; }
		}

		public void Open(string fileName)
		{
			if (!File.Exists(fileName))
				throw new FileNotFoundException("Excel file not found.", fileName);
			_FileName = fileName;
		}

		public IList<string> WorksheetNames
		{
			get
			{
				List<string> names = new List<string>();
				using (IExcelDataReader reader = CreateReader())
				{
					do
					{
						names.Add(reader.Name);
					} while (reader.NextResult());
				}
				return names;
			}
		}

		/// <summary>
		/// Reads the named worksheet into a table of string columns named by the DataTable
		/// (Column1, Column2...), one row per worksheet row, the first row included; empty cells
		/// are DBNull. An unknown worksheet gives null.
		/// </summary>
		public DataTable ImportWorksheet(string worksheetName)
		{
			using (IExcelDataReader reader = CreateReader())
			{
				do
				{
					if (string.Equals(reader.Name, worksheetName, StringComparison.OrdinalIgnoreCase))
					{
						DataTable table = new DataTable(worksheetName);
						while (reader.Read())
						{
							while (table.Columns.Count < reader.FieldCount)
								table.Columns.Add("", typeof(string));
							DataRow row = table.NewRow();
							for (int i = 0; i < reader.FieldCount; i++)
							{
								object value = reader.GetValue(i);
								if (value != null)
									row[i] = Convert.ToString(value, System.Globalization.CultureInfo.CurrentCulture);
							}
							table.Rows.Add(row);
						}
						return table;
					}
				} while (reader.NextResult());
			}
			return null;
		}

		private IExcelDataReader CreateReader()
		{
			if (_FileName == null)
				throw new InvalidOperationException("No Excel file is open.");
			Stream stream = File.Open(_FileName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite);
			return ExcelReaderFactory.CreateReader(stream);
		}

		public void Dispose()
		{
			_FileName = null;
		}
	}
}
