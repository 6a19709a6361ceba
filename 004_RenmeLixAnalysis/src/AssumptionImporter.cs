/*
 * Reads assumption definitions from a tab- or comma-separated text file and creates one
 * continuous-range assumption per usable line in the analysis passed to the constructor. Import
 * opens the file and passes the first line to DefineHeader. DefineHeader picks the separator and
 * column keys and stores them in fields that ProcessLine and DefineAssumption read for every later
 * line, so it must run first. Each line is split, mapped to an AssumptionDef, checked for a name
 * and a value, and handed to CreateAssumption. A line that fails is skipped without notice, and a
 * message box reports how many lines succeeded.
 */
using System;
using System.Windows.Forms;

using Microsoft.VisualBasic;

using RenmeLix.Utility;

namespace RenmeLix.Analysis
{
  public class AssumptionImporter
  {
    /// <summary>
    /// Holds one parsed line. A field whose column is missing, blank or unparsable keeps these
    /// defaults, so a line with only a name and a value gets minimum 0, maximum 100 and category
    /// General.
    /// </summary>
    private class AssumptionDef
    {
      public string Name = "New Assumption";
      public double Value = 50;
      public string Units = "";
      public double Minimum;
      public double Maximum = 100;
      public string Category = "General";
      public string Description = "";

      public AssumptionDef()
      {
      }
    }

    private ICVAnalysis _AnMgr;
    private string[] _Keys;
    private string _Splitter;

    public AssumptionImporter(ICVAnalysis analysis)
    {
      _AnMgr = analysis;
    }

    /// <summary>
    /// Drops the analysis and key references; Import and CreateAssumption depend on _AnMgr, so the
    /// importer is not usable afterwards.
    /// </summary>
    public void Dispose()
    {
      _AnMgr = null;
      _Keys = null;
    }

    public void Import(string FileName)
    {
      System.IO.StreamReader sr = null;
      string msg = null;
      int AssmpCount;
      int LineNum;
      string Line;

      try
      {
        sr = System.IO.File.OpenText(FileName);
      }
      catch (Exception ex)
      {
        // An open failure is wrapped as a critical error carrying the file name; nothing is read,
        // counted or shown.
        msg = "Cannot open file to read: " + FileName;
        throw new CVApplicationException(msg, ex, ecv_ErrorLevel.Critical);
      }
      try
      {
      AssmpCount = 0;
      LineNum = 0;

      Line = sr.ReadLine();
      LineNum++;

      RenmeLix.BasicUI.WaitCursor.Show();

      // When the first line is a header, the next line is read so the header is not parsed as
      // data; without a header the first line itself is processed as data below.
      if (DefineHeader(Line))
      {
        Line = sr.ReadLine();
        LineNum++;
      }

      while(true)
      {
        // A line that throws anywhere in parsing or creation, such as a missing name, an
        // unparsable value or a duplicate name, is skipped and not counted, and reading continues.
        try
        {
          RenmeLix.BasicUI.WaitCursor.Show();
          ProcessLine(Line);
          AssmpCount++;
        }
        catch (Exception)
        {}

        // Peek is checked after processing, so the line already in hand is processed before the
        // loop stops at end of file.
        if (sr.Peek() == -1 ) break;

        Line = sr.ReadLine();
        LineNum++;
      };
      }
      finally
      {
        sr.Close();
      }

      RenmeLix.BasicUI.WaitCursor.Clear();

      // The count includes only lines that created an assumption; for example, 10 data lines of
      // which 2 repeat existing names report 8.
      msg = AssmpCount.ToString() + " assumptions imported from text";
      string msgTitle = "Import Assumptions From Text File";
      RenmeLix.BasicUI.MessageBox.Show(_AnMgr.Application.FormsManager.AppWindow, msg, msgTitle, MessageBoxButtons.OK, MessageBoxIcon.Information);
    }

    /// <summary>
    /// Chooses tab or comma and fills _Keys with one key per column. Returns true when the line is
    /// a header, meaning some column, trimmed and lower-cased, equals name.
    /// </summary>
    private bool DefineHeader(string Line)
    {
      _Splitter = "\t";

      // extract keys from the line
      string[] Keys = Microsoft.VisualBasic.Strings.Split(Line, _Splitter, -1, CompareMethod.Binary);

      // it might have been comma separated
      if (Line.Split(new char[] { ',' }).Length > Keys.Length)
      {
        // Comma is chosen only when it yields more pieces than tab: "name,value,units" splits into
        // 1 piece by tab and 3 by comma, so comma is used for this line and every later one.
        _Splitter = ",";
        Keys = Microsoft.VisualBasic.Strings.Split(Line, _Splitter, -1, CompareMethod.Binary);
      }

      int NumberKeys = Keys.Length;
      _Keys = new string[NumberKeys];

      bool HasHeader = false;
      string Key = null;

      for (int i = 0; i < NumberKeys; i++)
      {
        Key = Keys[i];
        if (Key.Trim().ToLower() == "name")
        {
          HasHeader = true;
          break;
        }
      }

      // Header keys keep the column text trimmed but in its original case; DefineAssumption
      // lower-cases them, so Name and NAME both match. Unknown headers are kept and later ignored.
      if (HasHeader)
      {
        for (int i = 0; i < NumberKeys; i++)
        {
          Key = Keys[i];
          if (Key == null)
            Key = "";
          else
            Key = Key.Trim();

          _Keys[i] = Key;
        }
      }
      else
      {
        // Without a header, columns are read by position in this fixed order; an eighth or later
        // column gets an empty key and is ignored.
        for (int i = 0; i < NumberKeys; i++)
        {
          switch (i)
          {
            case 0: _Keys[i] = "name";         break;
            case 1: _Keys[i] = "value";        break;
            case 2: _Keys[i] = "units";        break;
            case 3: _Keys[i] = "minimum";      break;
            case 4: _Keys[i] = "maximum";      break;
            case 5: _Keys[i] = "category";     break;
            case 6: _Keys[i] = "description";  break;
            default: _Keys[i] = "";           break;
          }
        }
      }

      return HasHeader;
    }

    /// <summary>
    /// Splits with the separator chosen by DefineHeader and lines values up with _Keys. Missing
    /// trailing columns stay null and extra columns are dropped, so 3 keys and 5 values keep only
    /// the first 3 values.
    /// </summary>
    private void ProcessLine(string Line)
    {
      string Value = null;
      string[] Values = Microsoft.VisualBasic.Strings.Split(Line, _Splitter, -1, CompareMethod.Binary);

      int NumberValues = Values.Length;
      int NumberKeys = _Keys.Length;
      string[] sValues = new string[NumberKeys];

      for (int i = 0; i < NumberKeys; i++)
      {
        if (i < NumberValues)
        {
          Value = Values[i];
          if (Value == null)
            Value = "";
          else
            Value = Value.Trim();

          sValues[i] = Value;
        }
      }

      DefineAssumption(sValues);
    }

    private void DefineAssumption(string[] sValues)
    {
      int i;
      string Key = null;
      string Value = null;
      bool NameIsSet = false;
      bool ValueIsSet = false;
      int NumberOfKeys = _Keys.Length;
      AssumptionDef Assmp = new AssumptionDef();

      for (i = 0; i < NumberOfKeys; i++)
      {
        Key = _Keys[i];
        Value = sValues[i];

        if (Key != null && Key != "")
        {
          switch (Key.ToLower())
          {
            case "name":
              if (Value != null && Value.Trim() != "")
              {
                Assmp.Name = Value;
                NameIsSet = true;
              }
              break;

            case "value":
              if (Value != null && Value.Trim() != "")
              {
                try {
                  Assmp.Value = System.Convert.ToDouble(Value);
                  ValueIsSet = true;
                } catch (Exception) {}
              }
              break;

            case "units":
              if (Value != null && Value.Trim() != "")
              {
                Assmp.Units = Value;
              }
              break;

            case "minimum":
              if (Value != null && Value.Trim() != "")
              {
                try {
                  Assmp.Minimum = System.Convert.ToDouble(Value);
                } catch (Exception) {}
              }
              break;

            case "maximum":
              if (Value != null && Value.Trim() != "")
              {
                try {
                  Assmp.Maximum = System.Convert.ToDouble(Value);
                } catch (Exception) {}
              }
              break;

            case "category":
              if (Value != null && Value.Trim() != "")
              {
                Assmp.Category = Value;
              }
              break;

            case "description":
              if (Value != null && Value.Trim() != "")
              {
                Assmp.Description = Value;
              }
              break;
          }
        }
      }

      string msg = null;

      // Both a name and a value are required, and an unparsable value counts as missing. The
      // exception thrown here is caught in Import, so the line is simply skipped.
      if (!(NameIsSet & ValueIsSet))
      {
        if (!NameIsSet)
        {
          msg = "Invalid or missing assumption name in text line";
        }
        else
        {
          msg = "Invalid or missing assumption value in text line";
        }

        throw new CVApplicationException(msg, ecv_ErrorLevel.Critical);
      }

      try
      {
        CreateAssumption(Assmp);
      }
      catch (Exception ex)
      {
        msg = "Could not create new assumption: " + Assmp.Name;
        throw new CVApplicationException(msg, ex, ecv_ErrorLevel.Critical);
      }
    }

    /// <summary>
    /// Refuses a name already present in Assumptions; an exception from the lookup is treated as
    /// meaning the name is free.
    /// </summary>
    private void CreateAssumption(AssumptionDef Assmp)
    {
      ICVAnalysis Analysis = _AnMgr;
      bool NameExists = false;

      try
      {
        NameExists = (Analysis.Assumptions[Assmp.Name] == null) ? false : true;
      }
      catch (Exception)
      {
        NameExists = false;
      }

      if (!NameExists)
      {
        ICVAssumption NewAssmp = Analysis.Assumptions.NewAssumption(Assmp.Name, ecv_RangeType.Continuous,
                                          false, Assmp.Category, Assmp.Description, Assmp.Units);

        // The range was created as Continuous, so this cast holds. Minimum, maximum and Default
        // are all set before SetValuesToDefault is called, so Default already holds the imported
        // value.
        ICVContinuousRange ContRange = (ICVContinuousRange) NewAssmp.Range;
        ContRange.Minimum = Assmp.Minimum;
        ContRange.Maximum = Assmp.Maximum;
        ContRange.Default = Assmp.Value;
        NewAssmp.SetValuesToDefault();

      }
      else
      {
        throw new CVApplicationException("Assumption name already exists: " + Assmp.Name, ecv_ErrorLevel.Critical);
      }
    }
  }
}
