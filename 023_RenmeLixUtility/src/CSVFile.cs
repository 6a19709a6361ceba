using System;
using System.Data;
using System.Collections;
using System.IO;
using System.Text;

namespace RenmeLix.Utility
{
	/// <summary>
	/// Conversion function for converting a CSV file into a DataTable.
	/// </summary>
	public abstract class CSVFile
	{
		/// <summary>
		/// The parser is a state machine. InQuote means inside a quoted field, PrevQuote means a
		/// quote just closed it, and RowEnd means the last character ended a row.
		/// </summary>
		private enum CSVState
		{
			Default, InQuote, PrevQuote, RowEnd,
		}

		/// <summary>
		/// Create a DataTable from a CSV file.
		/// </summary>
		/// <param name="filename">filename for CSV file to read</param>
		/// <returns>DataTable containing CSV file contents</returns>
		public static DataTable ReadCSVFile(string filename)
		{
			DataTable table = null;
			// A doubled quote inside a quoted field yields one literal quote. For example, "a""b"
			// gives a"b.
			CSVState state = CSVState.Default;
			string data = null;
			StringBuilder sb = null;
			char ch = '\0';
			int i = 0;
			ArrayList rowValues = null;

			table = new DataTable(filename);

			// Read entire file into a single string.
			StreamReader filereader = new StreamReader(filename);
			data = filereader.ReadToEnd();
			filereader.Close();

			// An empty file returns a table with no columns and no rows.
			if (data.Length > 0)
			{
				// Ensure last line ends in a newline.
				if (data[data.Length-1] != '\n')
				{
					// The added newline closes the last row, so it is added to the table like any
					// other.
					data += Environment.NewLine;
				}

				sb = new StringBuilder();
				rowValues = new ArrayList();
				state = CSVState.Default;

				// Parse character by character.
				for (i = 0; i < data.Length; i++)
				{
					ch = data[i];
					if (ch == '"')
					{
						// Handle quotes.
						if (state == CSVState.InQuote)
						{
							state = CSVState.PrevQuote;
						}
						else if (state == CSVState.PrevQuote)
						{
							// A quote right after a closing quote puts the field back in quoted
							// mode, which is why "" inside quotes stores one quote.
							sb.Append(ch);	// Quote is case for literal quote (i.e. "").
							state = CSVState.InQuote;
						}
						else
						{
							state = CSVState.InQuote;
						}
					}

					else if (ch == ',')
					{
						// Handle comma delimiters.
						if (state == CSVState.InQuote)
						{
							sb.Append(ch);
						}
						else
						{
							// Finished a value...
							rowValues.Add(sb.ToString());
							sb = new StringBuilder();
							state = CSVState.Default;
						}
					}
					else if (ch == '\r' || ch == '\n')
					{
						// Handle row delimiters.
						if (state != CSVState.RowEnd)
						{
							if (state == CSVState.InQuote)
							{
								// Line breaks inside quotes stay in the value, so a single field
								// can span several lines.
								sb.Append(ch);
							}
							else
							{
								// Finished a value...
								rowValues.Add(sb.ToString());
								sb = new StringBuilder();
								state = CSVState.RowEnd;
							}
						}
					}
					else
					{
						// Only other characters are data (or garbage).
						if (state == CSVState.RowEnd)
						{
							// A non-delimiter character after a row end starts the next row's
							// first value.
							state = CSVState.Default;
						}
						sb.Append(ch);
					}

					// The check runs after every character, but RowEnd only lasts until the next
					// data or quote character. A quote right after a row end moves to InQuote
					// without leaving RowEnd first.
					if (state == CSVState.RowEnd)
					{
						// Add row when row end found.
						if (rowValues.Count > 0)
						{
							AddRow(table, rowValues);
						}
						rowValues.Clear();
					}
				}
			}

			// Return table.
			return table;
		}

		private static void AddRow(DataTable table, ArrayList rowValues)
		{
			DataRow row = null;
			int i=0;

			// Rows may differ in length. The table widens to fit the longest row seen so far, and
			// shorter rows leave their extra columns null.
			SetupColumns(table, rowValues.Count);

			// Create new data row.
			row = table.NewRow();
			for (i=0; i < rowValues.Count; i++)
			{
				row[i] = rowValues[i];
			}
			// Add to table.
			table.Rows.Add(row);
		}

		// Adds string columns until the table has at least count columns.
		private static void SetupColumns(DataTable table, int count)
		{
			while (table.Columns.Count < count)
			{
				// An empty name makes DataTable generate default column names.
				table.Columns.Add("",typeof(System.String));
			}
		}

		/// <summary>
		/// Writes a DataTable as a CSV file: a first row of column names, then one row a record.
		/// Values holding a comma, quote or line break are quoted, with quotes doubled.
		/// </summary>
		public static void WriteCSVFile(DataTable table, string filename)
		{
			using (StreamWriter writer = new StreamWriter(filename))
			{
				string[] values = new string[table.Columns.Count];
				for (int i = 0; i < values.Length; i++)
					values[i] = Quote(table.Columns[i].ColumnName);
				writer.WriteLine(string.Join(",", values));
				foreach (DataRow row in table.Rows)
				{
					for (int i = 0; i < values.Length; i++)
						values[i] = Quote(Convert.ToString(row[i], System.Globalization.CultureInfo.InvariantCulture));
					writer.WriteLine(string.Join(",", values));
				}
			}
		}

		private static string Quote(string value)
		{
			if (value.IndexOfAny(new char[] { ',', '"', '\r', '\n' }) < 0)
				return value;
			return "\"" + value.Replace("\"", "\"\"") + "\"";
		}

	}
}
