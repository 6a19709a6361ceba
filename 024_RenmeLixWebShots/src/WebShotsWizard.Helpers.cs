/*
 * Supports the WebShots wizard form with helpers that copy the gathered wizard data onto the tool,
 * fill and edit list views, clean user text, and build unique folder titles. Most helpers read or
 * write the shared _WebShotsData and _WebShotsTool objects. Text filters such as VerifyNumeric
 * rewrite a TextBox while keeping its caret in place. StoreLastAffectedComponents snapshots the
 * affected charts and indicators into _WebShotsData; UncheckRemovedChartsIndicators later compares
 * the current list against that snapshot and then empties it, so the two must run in that order.
 * GetDependentScenarios walks a formula tree recursively to collect scenario names, and several
 * helpers report errors through CVError.ShowError instead of throwing.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using RenmeLix.Utility;
using RenmeLix.Analysis;
using RenmeLix.BasicUI;
using RenmeLix.AnalysisUI;
using ActiproSoftware.Wizard;
using RenmeLix.WebShots;
using RenmeLix.WebShots.Windows;
using RenmeLix.WebShots.Navigation;
using Microsoft.VisualBasic;
using System.Text.RegularExpressions;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Geometry;

namespace RenmeLix.WebShots
{
  /// <summary>
  /// Summary description for WebShotsWizard.
  /// </summary>
  public partial class WebShotsWizard : System.Windows.Forms.Form
  {


    /// <summary>
    /// Copies the settings gathered by the wizard from _WebShotsData onto _WebShotsTool and pushes
    /// edited descriptions back to the analysis. Any exception is shown to the user and the
    /// remaining assignments are skipped, so the tool may be left partly updated.
    /// </summary>
    private void SaveAnalysisSettings()
    {
      try
      {
        //clean up if necessary
        _bNavigateForward = true;
        // Alerts and default-value filling are switched off so the page processing below runs
        // without prompts; this method does not restore these flags afterwards.
        _bShowAlerts = false;
        _autoAddDefaultUseValues = false;
        // Runs before any copying, so whatever ProcessCurrentWizardPage writes to _WebShotsData is
        // included in the values copied below.
        ProcessCurrentWizardPage();

        _WebShotsTool.AddGraphic = _WebShotsData.AddGraphic;
        _WebShotsTool.AnalysisDescription = _WebShotsData.AnalysisInformation.WSDescription;

        //copy assumptions
        WSDescriptionComponents theComponents = new WSDescriptionComponents();
        // The assumptions are gathered into a fresh WSDescriptionComponents collection, which
        // replaces the tool's previous list rather than merging with it.
        foreach (WSAssumption aWSAssumption in _WebShotsData.WSAssumptions)
        {
          theComponents.Add((WSDescriptionComponent)aWSAssumption);
        }
        _WebShotsTool.Assumptions = theComponents;

        _WebShotsTool.IncludeAffectedComponents = _WebShotsData.IncludeAffectedComponents;
        _WebShotsTool.IncludeDateTime = _WebShotsData.IncludeDateTime;
        _WebShotsTool.LinkToReports = _WebShotsData.LinkToReports;
        _WebShotsTool.PathToGraphic = _WebShotsData.PathToGraphic;
        _WebShotsTool.ReportAssumptions = _WebShotsData.ReportAssumptions;
        _WebShotsTool.ReportCharts = _WebShotsData.ReportCharts;
        _WebShotsTool.ReportIndicators = _WebShotsData.ReportIndicators;
        _WebShotsTool.ReportsArray = _WebShotsData.ReportsArray;
        _WebShotsTool.ReportsDirPath = _WebShotsData.ReportsDirPath;
        _WebShotsTool.Scenarios = _WebShotsData.Scenarios;
        _WebShotsTool.SlideShow = _WebShotsData.SlideShow;
        _WebShotsTool.WebShotsAuthor = _WebShotsData.WebShotsAuthor;
        _WebShotsTool.WebShotsImageTitle = _WebShotsData.WebShotsImageTitle;
        _WebShotsTool.WebShotsImageURL = _WebShotsData.WebShotsImageURL;
        _WebShotsTool.WebShotsTitle = _WebShotsData.WebShotsTitle;
        _WebShotsTool.WebShotValuesArray = _WebShotsData.WebShotValuesArray;
        _WebShotsTool.WebShotsSummary = _WebShotsData.WebShotsSummary;
        _WebShotsTool.OpenWebShots = _WebShotsData.OpenWebShots;

        //remove any orphaned values from settings
        _WebShotsTool.WSAssumptionDefaults.Clear();
        // All three per-assumption tables are emptied so names of assumptions no longer selected
        // do not survive. Only defaults and use values are rebuilt below, so WSAssumptionNewValues
        // stays empty after this method.
        _WebShotsTool.WSAssumptionNewValues.Clear();
        _WebShotsTool.WSAssumptionUseValues.Clear();

        // SettingsInitialized is set only here and only to true, once the finish page has been
        // displayed; otherwise it keeps its previous value.
        if (_finishDisplayed)
          _WebShotsTool.SettingsInitialized = true;

        _WebShotsTool.MapQuality = _WebShotsData.MapQuality;

        //assemble tool settings
        foreach (WSAssumption aWSAssumption in _WebShotsData.WSAssumptions)
        {
          // Both tables are keyed by assumption name, so when two assumptions share a name only
          // the later one's entries remain. Use values are stored as a Hashtable keyed "0", "1",
          // ... by ArrayToHash, which HashToArray reverses.
          _WebShotsTool.WSAssumptionDefaults[aWSAssumption.Assumption.Name] =
              aWSAssumption.WebShotDefaultsHash;
          _WebShotsTool.WSAssumptionUseValues[aWSAssumption.Assumption.Name] =
              ArrayToHash(aWSAssumption.UseValuesList);
        }

        //update descriptions
        if (_WebShotsData.AnalysisInformation.ReplaceComponentDescription)
        {
          // The analysis description is overwritten only when the user asked for it; the tool
          // receives WSDescription either way.
          this.Analysis.Description = _WebShotsData.AnalysisInformation.WSDescription;
        }
        // Descriptions are updated for all four selected component groups, in this order, after
        // the tool settings are in place.
        UpdateComponentDescriptions(_WebShotsData.ReportAssumptions);
        UpdateComponentDescriptions(_WebShotsData.ReportCharts);
        UpdateComponentDescriptions(_WebShotsData.ReportIndicators);
        UpdateComponentDescriptions(_WebShotsData.Scenarios);
      }
      catch (Exception exp)
      {
        CVError.ShowError(this,
            WSResourceLoader.LoadString("err_SaveAnalysisSettings"), exp);
      }
    }

    /// <summary>
    /// Shorthand that adds an unchecked item with the given tag.
    /// </summary>
    private System.Windows.Forms.ListViewItem AddListViewItem(
        ListView theListView,
        ArrayList alList,
        Object aTag)
    {
      return AddListViewItem(theListView, alList, aTag, false);
    }

    /// <summary>
    /// Shorthand that adds an unchecked item with no tag.
    /// </summary>
    private System.Windows.Forms.ListViewItem AddListViewItem(
        ListView theListView,
        ArrayList alList)
    {
      return AddListViewItem(theListView, alList, null, false);
    }

    /// <summary>
    /// Creates one list view row from alList: its first entry becomes the item text and later
    /// entries fill the following columns. Returns the new item, or null after showing an error,
    /// for example when alList holds a non-string entry and the foreach cast fails.
    /// </summary>
    private System.Windows.Forms.ListViewItem AddListViewItem(
        ListView theListView,
        ArrayList alList,
        Object aTag,
        bool bChecked)
    {
      try
      {
        System.Windows.Forms.ListViewItem theItem = new System.Windows.Forms.ListViewItem();
        foreach (String sValue in alList)
        {
          // A new ListViewItem already has one subitem for its own text, so after this loop there
          // are alList.Count + 1 subitems and the indexed writes below stay in range.
          theItem.SubItems.Add("");
        }
        // The item is added before its texts are set; if a later step throws, the row stays in the
        // list even though null is returned.
        theListView.Items.AddRange(new ListViewItem[] { theItem });
        for (int k = 0; k <= alList.Count - 1; k++)
        {
          theItem.SubItems[k].Text = Convert.ToString(alList[k]);
        }
        theItem.Tag = aTag;
        // The check state is applied only when the list shows check boxes.
        if (theListView.CheckBoxes)
          theItem.Checked = bChecked;
        return theItem;
      }
      catch (Exception exp)
      {
        CVError.ShowError(this, WSResourceLoader.CreateString(
            "err_AddListViewItem", theListView.Name), exp);
      }
      return null;
    }

    /// <summary>
    /// Adds values with a limit but without a source control to prune.
    /// </summary>
    private bool AddValuesToListView(ArrayList alValues,
        ListView theListView,
        int iAddLimit)
    {
      return AddValuesToListView(alValues, theListView, iAddLimit, null);
    }

    /// <summary>
    /// Adds values with no limit; -1 turns limit checking off.
    /// </summary>
    private bool AddValuesToListView(ArrayList alValues,
        ListView theListView)
    {
      return AddValuesToListView(alValues, theListView, -1, null);
    }

    /// <summary>
    /// Adds each string of alValues as a one-column row unless a row with the same trimmed
    /// first-column text already exists. With an iAddLimit of zero or more, adding stops once the
    /// list holds that many rows and false is returned so the caller can warn; otherwise it returns
    /// true. Example: limit 3, two rows present, new values X and Y: X is added, bringing the list
    /// to 3, then Y stops the loop and false is returned.
    /// </summary>
    private bool AddValuesToListView(ArrayList alValues,
        ListView theListView,
        int iAddLimit, Control theSourceControl)
    {
      bool bItemAddOK = false;
      bool bEnforceLimit = false;
      bool bMessageShown = true;
      ArrayList theItemTag = null;

      if (iAddLimit > -1)
        bEnforceLimit = true;

      foreach (String theValue in alValues)
      {
        bItemAddOK = true;
        foreach (ListViewItem theItem in theListView.Items)
        {
          // Duplicates are found by comparing trimmed text in column 0 only, so " A" and "A" count
          // as the same value.
          if (theItem.SubItems[0].Text.Trim() == theValue.Trim())
          {
            bItemAddOK = false;
            break;
          }
        }
        if ((bEnforceLimit & bItemAddOK))
        {
          // The limit is checked only for values that would actually be added, so duplicates never
          // trigger the stop.
          if (theListView.Items.Count >= iAddLimit)
          {
            bMessageShown = false;
            break;
          }
        }
        if (bItemAddOK)
        {
          theItemTag = new ArrayList();
          theItemTag.Add(theValue);
          AddListViewItem(theListView, theItemTag);
          // Each added value is removed from the control it came from, matched by control name
          // against the new-values text box or list view; any other control is left alone.
          if (theSourceControl != null)
          {
            if (theSourceControl.Name == txtbxNewValues.Name)
            {
              RemoveTextItem(txtbxNewValues, theValue);
            }
            else if (theSourceControl.Name == lstvwNewValues.Name)
            {
              RemoveListViewItem(lstvwNewValues, theValue);
            }
          }
        }
      }
      return bMessageShown;
    }

    //handles numbers at the end
    private string AppendNumber(string inString)
    {
      return AppendNumber(inString, 0);
    }

    /// <summary>
    /// Increments the number at the end of a trimmed string, or appends 2 when there is none.
    /// Example: "Report" gives "Report2" and "Report9" gives "Report10". With MaxLength above zero,
    /// the text part is shortened so text plus number fits: "Report9" with MaxLength 7 becomes
    /// "Repor10". An empty string returns "2".
    /// </summary>
    private string AppendNumber(string inString, int MaxLength)
    {
      int k = 0;
      int j = 0;
      string outString = "1";
      inString = inString.Trim(' ');
      j = inString.Length;
      k = j;

      // Scans from the end while characters are numeric. Afterwards k is the length of the
      // non-numeric prefix and outString holds the trailing digits, or keeps its starting "1" when
      // there are none.
      for (k = k; k >= 1; k--)
      {
        if (!Information.IsNumeric(inString.Substring(k - 1, 1)))
        {
          break;
        }
        outString = inString.Substring(inString.Length - (j - k + 1));
      }

      // BigInteger parses digit runs of any length, so long trailing numbers do not overflow.
      outString = (System.Numerics.BigInteger.Parse(outString) + 1).ToString("D");
      if (MaxLength == 0)
      {
        inString = inString.Substring(0, k) + outString;
      }
      else
      {
        inString = inString.Substring(0, k);
        // Because the comparison is strict, a result exactly MaxLength long also takes the
        // shortening branch, which produces the same text when the prefix is long enough.
        if (MaxLength > inString.Length + outString.Length)
        {
          inString = inString + outString;
        }
        else
        {
          inString = inString.Substring(0, MaxLength - outString.Length) + outString;
        }
      }

      return inString;
    }

    /// <summary>
    /// Turns a list into a Hashtable keyed by the string form of each position, "0", "1", ...; null
    /// or empty input gives an empty table.
    /// </summary>
    private Hashtable ArrayToHash(ArrayList alValue)
    {
      Hashtable htValue = new Hashtable();
      int k = 0;
      if ((alValue != null) && alValue.Count > 0)
      {
        foreach (Object oValue in alValue)
        {
          htValue[Convert.ToString(k)] = oValue;
          k++;
        }
      }
      return htValue;
    }

    /// <summary>
    /// Lets the user pick an image file and returns its path, or an empty string when the dialog is
    /// cancelled; it never returns null.
    /// </summary>
    private string BrowseForImage()
    {
      string theFile = null;
      OpenFileDialog theDialog = new OpenFileDialog();
      theDialog.Title = "Browse for Image";
      theDialog.Filter = "Web Images (*.gif, *.jpg, *.png)" +
          "|*.gif;*.jpg;*.png|All Files (*.*)|*.*";
      theDialog.FilterIndex = 0;
      theDialog.ShowReadOnly = false;
      theDialog.ShowHelp = false;
      // Until a file has been chosen once, the dialog opens in the analysis folder's "Compare
      // Images" subfolder; after that no initial folder is set.
      if (!_bImageBrowsed)
      {
        string sTemp = null;
        sTemp = System.IO.Path.Combine(Analysis.Path, "Compare Images");
        theDialog.InitialDirectory = sTemp;
      }
      if (theDialog.ShowDialog(_FormsMgr.AppWindow) == System.Windows.Forms.DialogResult.OK)
      {
        _bImageBrowsed = true;
        theFile = theDialog.FileName;
      }
      else
      {
        theFile = "";
      }
      return theFile;
    }

    /// <summary>
    /// Removes every character that is invalid in a path, plus the separator and wildcard
    /// characters listed below, so the result can serve as a single folder name. Example: "A/B: C?"
    /// becomes "AB C". An empty string is returned unchanged.
    /// </summary>
    private String GetCleanDirectoryName(String Name)
    {
      if (Name != "")
      {
        ArrayList theInChars = new ArrayList(Path.InvalidPathChars);
        ArrayList theExtraChars = new ArrayList();
        theExtraChars.Add('/');
        theExtraChars.Add('\\');
        theExtraChars.Add(':');
        theExtraChars.Add('*');
        theExtraChars.Add('?');
        theExtraChars.Add('<');
        theExtraChars.Add('>');
        theExtraChars.Add('"');

        String sChar = null;
        string sRegExp = "[";
        foreach (Char aChar in theExtraChars)
        {
          // Extra characters are added only if missing, so the regex character class lists each
          // one once.
          if (!theInChars.Contains(aChar))
          {
            theInChars.Add(aChar);
          }
        }
        foreach (Object aChar in theInChars)
        {
          // Each character is written as a hex escape, so characters with special meaning inside a
          // regex class, such as a backslash, need no separate escaping.
          sChar = Convert.ToInt32((Char)aChar).ToString("x2");
          sRegExp += @"\x" + sChar;
        }
        sRegExp += "]";
        Name = Regex.Replace(Name, sRegExp, "");
      }
      return Name;
    }

    /// <summary>
    /// Strips commas, double quotes and single quotes from a value, for example turning O'Neil, "A"
    /// into ONeil A; an empty string is returned unchanged.
    /// </summary>
    private String GetCleanValue(String sValue)
    {
      if (sValue != "")
      {
        ArrayList theInChars = new ArrayList();
        theInChars.Add(',');
        theInChars.Add('"');
        theInChars.Add('\'');
        String sChar = null;
        string sRegExp = "[";
        foreach (Object aChar in theInChars)
        {
          sChar = Convert.ToInt32((Char)aChar).ToString("x2");
          sRegExp += @"\x" + sChar;
        }
        sRegExp += "]";
        sValue = Regex.Replace(sValue, sRegExp, "");
      }
      return sValue;
    }

    /// <summary>
    /// Walks a formula tree and adds to alScenarios the scenario name of every lookup that names
    /// one of the scenarios selected in _WebShotsData. Only the operator types tested below are
    /// descended; any other node contributes nothing. Names are added without a duplicate check, so
    /// a scenario used twice appears twice.
    /// </summary>
    private void GetDependentScenarios(ICVFormula f,
        ArrayList alScenarios, String sHostLayer)
    {
      try
      {
        ICVLookup l = null;
        if (f is CVOpIf)
        {
          // For an If node only operands 0 and 2 are searched; operand 1 is not visited.
          GetDependentScenarios(f.GetOperand(0), alScenarios, sHostLayer);
          GetDependentScenarios(f.GetOperand(2), alScenarios, sHostLayer);
        }
        else if (f is CVOpElse)
        {
          GetDependentScenarios(f.GetOperand(0), alScenarios, sHostLayer);
        }
        else if (f is CVOpEqual)
        {
          GetDependentScenarios(f.GetOperand(0), alScenarios, sHostLayer);
          GetDependentScenarios(f.GetOperand(1), alScenarios, sHostLayer);
        }
        else if (f is CVOpSubtract)
        {
          GetDependentScenarios(f.GetOperand(0), alScenarios, sHostLayer);
          GetDependentScenarios(f.GetOperand(1), alScenarios, sHostLayer);
        }
        else if (f is CVOpMultiply)
        {
          GetDependentScenarios(f.GetOperand(0), alScenarios, sHostLayer);
          GetDependentScenarios(f.GetOperand(1), alScenarios, sHostLayer);
        }
        else if (f is CVOpDivide)
        {
          GetDependentScenarios(f.GetOperand(0), alScenarios, sHostLayer);
          GetDependentScenarios(f.GetOperand(1), alScenarios, sHostLayer);
        }
        else if (f is CVOpParen)
        {
          GetDependentScenarios(f.GetOperand(0), alScenarios, sHostLayer);
        }
        else if (f is CVOpLookup)
        {
          // The lookup text is parsed against sHostLayer so that a lookup naming its scenario can
          // be read.
          l = CVFormulaHelper.ParseLookup(this.Analysis,
              f.GetOperand(0).FormulaString, sHostLayer);
          if (l.ScenarioSpecified)
          {
            if (_WebShotsData.Scenarios.Contains(l.ScenarioName))
            {
              alScenarios.Add(l.ScenarioName);
            }
          }
        }
      }
      catch (Exception exp)
      {
        // An error in one branch is shown and that branch is abandoned, but callers higher in the
        // recursion keep walking their other operands.
        CVError.ShowError(this,
            WSResourceLoader.CreateString("err_GetDependentScenarios", f.FormulaString), exp);
      }
    }

    /// <summary>
    /// Returns the choices of a discrete range as strings; the cast throws when aRange is not
    /// discrete, and this method does not catch it.
    /// </summary>
    private ArrayList GetOptions(ICVRange aRange)
    {
      ICVDiscreteRange theDiscreteRange = (ICVDiscreteRange)aRange;
      ArrayList alOptions = new ArrayList();
      foreach (Object aValue in theDiscreteRange.Choices)
      {
        alOptions.Add(aValue.ToString());
      }
      return alOptions;
    }

    private string GetValidTitle(string Title)
    {
      return GetValidTitle(Title, 0);
    }

    /// <summary>
    /// Cleans the title for use as a folder name, then bumps its trailing number until no folder of
    /// that name exists under WebShotsFolder. Example: if "Shots" and "Shots2" both exist, the
    /// result is "Shots3".
    /// </summary>
    private string GetValidTitle(string Title, int MaxLength)
    {
      Title = GetCleanDirectoryName(Title);
      while (System.IO.Directory.Exists(System.IO.Path.Combine(_WebShotsData.WebShotsFolder, Title)))
      {
        Title = AppendNumber(Title, MaxLength);
      }
      return Title;
    }

    /// <summary>
    /// Reverses ArrayToHash by reading keys "0" to Count-1 in order; a missing key puts null in its
    /// place, and keys outside that range are never read.
    /// </summary>
    private ArrayList HashToArray(Hashtable htValue)
    {
      ArrayList alValue = new System.Collections.ArrayList();
      int k = 0;

      if ((htValue != null) && htValue.Count > 0)
      {
        for (k = 0; k <= htValue.Count - 1; k++)
        {
          alValue.Add(htValue[Convert.ToString(k)]);
        }
      }
      return alValue;
    }

    /// <summary>
    /// Fills the combo box with the components and selects the first entry when any exist. A layer
    /// is listed only when it is valid and backed by a feature class; other components are always
    /// listed. Pass bClear false to append to existing entries.
    /// </summary>
    private void ListComponents(ICollection items, ComboBox cbo, bool bClear)
    {
      ICVLayer lay = null;
      if (bClear)
      {
        cbo.Items.Clear();
      }
      foreach (ICVAnalysisComponent comp in items)
      {
        if (comp.ComponentType == ecv_ComponentType.Layer)
        {
          lay = (ICVLayer)comp;
          if (lay.IsValid & lay.SourceType == ecv_DatasetType.FeatureClass)
          {
            cbo.Items.Add(new ComboItem(
                comp, comp.Name));
          }
        }
        else
        {
          cbo.Items.Add(new ComboItem(
              comp, comp.Name));
        }
      }
      if (cbo.Items.Count > 0)
      {
        cbo.SelectedIndex = 0;
      }
    }

    /// <summary>
    /// On a Ctrl+click of a check box, gives every other item the new state of the clicked item;
    /// the clicked item itself changes through the event.
    /// </summary>
    private void ListViewCheck(ListView theListView,
        ItemCheckEventArgs e)
    {
      if (_bIgnoreCheck)
      {
        return;
      }

      if ((ModifierKeys & Keys.Control) == Keys.Control)
      {
        bool bChecked = false;
        bChecked = (e.NewValue == CheckState.Checked);
        // Setting Checked on the other items raises this event again; the flag makes those nested
        // calls return at once instead of repeating the loop.
        _bIgnoreCheck = true;
        foreach (ListViewItem aViewItem in theListView.Items)
        {
          if ((aViewItem.Index != e.Index))
          {
            aViewItem.Checked = bChecked;
          }
        }
        _bIgnoreCheck = false;
      }
    }

    /// <summary>
    /// Sets each control's Text from the resource string named sPrefix plus the control's Name. The
    /// array is typed object because ColumnHeader is not a Control; entries of other types are
    /// skipped.
    /// </summary>
    private void LoadControlText(String sPrefix, Object[] ControlArray)
    {
      int k = 0;
      k = 0;
      for (k = 0; k <= ControlArray.GetUpperBound(0); k++)
      {
        if (ControlArray[k] is CheckBox)
        {
          ((CheckBox)ControlArray[k]).Text = WSResourceLoader.LoadString(
              sPrefix + ((CheckBox)ControlArray[k]).Name);
        }
        else if (ControlArray[k] is Label)
        {
          ((Label)ControlArray[k]).Text = WSResourceLoader.LoadString(
              sPrefix + ((Label)ControlArray[k]).Name);
        }
        else if (ControlArray[k] is GroupBox)
        {
          ((GroupBox)ControlArray[k]).Text = WSResourceLoader.LoadString(
              sPrefix + ((GroupBox)ControlArray[k]).Name);
        }
        else if (ControlArray[k] is RadioButton)
        {
          ((RadioButton)ControlArray[k]).Text = WSResourceLoader.LoadString(
              sPrefix + ((RadioButton)ControlArray[k]).Name);
        }
        else if (ControlArray[k] is Button)
        {
          ((Button)ControlArray[k]).Text = WSResourceLoader.LoadString(
              sPrefix + ((Button)ControlArray[k]).Name);
        }
        else if (ControlArray[k] is ColumnHeader)
        {
          ((ColumnHeader)ControlArray[k]).Text = WSResourceLoader.LoadString(
              sPrefix + ((ColumnHeader)ControlArray[k]).Name);
        }
      }
    }

    private void OnHelp(int iTopic)
    {
      CVHtmlHelper.DisplayTopic(iTopic);
    }

    private void OnHelp(string sPage)
    {
      CVHtmlHelper.DisplayTopic(sPage);
    }

    /// <summary>
    /// Moves all checked items to the top of the list, keeping their relative order and the order
    /// of the rest. Example: A, B checked, C, D checked becomes B, D, A, C.
    /// </summary>
    private void PromoteChecked(ListView theListView)
    {
      ArrayList alChecked = new System.Collections.ArrayList();
      int iPromoteIndex = 0;

      foreach (ListViewItem aViewItem in theListView.Items)
      {
        if (aViewItem.Checked)
        {
          // Checked items are collected first so that removing and inserting does not change Items
          // while it is being enumerated.
          alChecked.Add(aViewItem);
        }
      }
      foreach (ListViewItem aViewItem in alChecked)
      {
        theListView.Items.Remove(aViewItem);
        theListView.Items.Insert(iPromoteIndex, aViewItem);
        iPromoteIndex++;
      }
    }

    /// <summary>
    /// Removes the first row whose column 0 text exactly matches sValue, with no trimming; nothing
    /// happens when no row matches.
    /// </summary>
    private void RemoveListViewItem(ListView theListView, string sValue)
    {
      try
      {
        bool bItemFound = false;
        ListViewItem foundItem = null;
        foreach (ListViewItem item in theListView.Items)
        {
          if (item.SubItems[0].Text == sValue)
          {
            bItemFound = true;
            foundItem = item;
            break;
          }
        }
        if (bItemFound)
        {
          theListView.Items.Remove(foundItem);
        }
      }
      catch (Exception exp)
      {
        CVError.ShowError(this, WSResourceLoader.LoadString("err_RemoveListViewItem"), exp);
      }
    }

    /// <summary>
    /// Rewrites the text box without the lines whose trimmed text equals the trimmed sValue,
    /// joining the rest with newlines and no trailing newline. Every matching line is dropped, not
    /// just the first.
    /// </summary>
    private void RemoveTextItem(TextBox theTextBox, String sValue)
    {
      ArrayList alValues = new System.Collections.ArrayList();
      ArrayList alValuesOut = new System.Collections.ArrayList();
      int iAddLimit = 0;
      String sValues = "";
      foreach (String sLine in GUIHelper.SplitString(theTextBox.Text))
      {
        if (sLine.Trim() != sValue.Trim())
        {
          alValuesOut.Add(sLine);
        }
      }
      foreach (string sValuesOut in alValuesOut)
      {
        // iAddLimit here only counts lines written so far, so a newline follows every line except
        // the last.
        iAddLimit += 1;
        sValues += sValuesOut;
        if (iAddLimit < alValuesOut.Count)
          sValues += Environment.NewLine;
      }
      theTextBox.Text = sValues;
    }

    /// <summary>
    /// Stores the help page for the current wizard page in _HelpTopic; a page not listed leaves the
    /// previous topic in place.
    /// </summary>
    private void SetHelp()
    {
      if ((wzdWebShots.SelectedPage == wzdWelcomePage))
      {
        _HelpTopic = "WebShots_Wizard\\Using_the_WebShots_Wizard.htm";
        return;
      }
      if ((wzdWebShots.SelectedPage == wzdChooseScenarios))
      {
        _HelpTopic = "WebShots_Wizard\\Using_the_WebShots_Wizard.htm#Choose_Scenario";
        return;
      }
      if ((wzdWebShots.SelectedPage == wzdChooseAssumptions))
      {
        _HelpTopic = "WebShots_Wizard\\Using_the_WebShots_Wizard.htm#Choose_Assumptions";
        return;
      }
      if ((wzdWebShots.SelectedPage == wzdAffectedComponents))
      {
        _HelpTopic = "WebShots_Wizard\\Using_the_WebShots_Wizard.htm#Affected_components";
        return;
      }
      if ((wzdWebShots.SelectedPage == wzdSetValues))
      {
        _HelpTopic = "WebShots_Wizard\\Using_the_WebShots_Wizard.htm#Choose_discrete_settings";
        return;
      }
      if ((wzdWebShots.SelectedPage == wzdChooseWebShots))
      {
        _HelpTopic = "WebShots_Wizard\\Using_the_WebShots_Wizard.htm#Choose_and_Label_WebShots";
        return;
      }
      if ((wzdWebShots.SelectedPage == wzdSlideShowOrder))
      {
        _HelpTopic = "WebShots_Wizard\\Using_the_WebShots_Wizard.htm#Slide_show_order";
        return;
      }
      if ((wzdWebShots.SelectedPage == wzdReportAssumptions))
      {
        _HelpTopic = "WebShots_Wizard\\Using_the_WebShots_Wizard.htm#Assumptions_to_display";
        return;
      }
      if ((wzdWebShots.SelectedPage == wzdReportIndicators))
      {
        _HelpTopic = "WebShots_Wizard\\Using_the_WebShots_Wizard.htm#Indicators to display";
        return;
      }
      if ((wzdWebShots.SelectedPage == wzdReportCharts))
      {
        _HelpTopic = "WebShots_Wizard\\Using_the_WebShots_Wizard.htm#Charts_to_display";
        return;
      }
      if ((wzdWebShots.SelectedPage == wzdDescriptions))
      {
        _HelpTopic = "WebShots_Wizard\\Using_the_WebShots_Wizard.htm#Descriptions";
        return;
      }
      if ((wzdWebShots.SelectedPage == wzdLink2Reports))
      {
        _HelpTopic = "WebShots_Wizard\\Using_the_WebShots_Wizard.htm#Link_to_Reports";
        return;
      }
      if ((wzdWebShots.SelectedPage == wzdFinishPage))
      {
        _HelpTopic = "WebShots_Wizard\\Using_the_WebShots_Wizard.htm#Finish";
        return;
      }
    }

    /// <summary>
    /// When exactly one row is selected, shows its first-column text as the list view's tooltip;
    /// otherwise clears the tooltip.
    /// </summary>
    private void SetListViewToolTip(ListView theListView)
    {
      ListViewItem theItem = null;
      if ((theListView.SelectedItems.Count == 1))
      {
        theItem = theListView.SelectedItems[0];
        tooltipWebShots.SetToolTip(theListView, theItem.SubItems[0].Text);
      }
      else
      {
        tooltipWebShots.SetToolTip(theListView, "");
      }
    }

    /// <summary>
    /// Stores the Charts and Indicators that are included
    /// in the Charts and Indicators controls.
    /// </summary>
    /// <remarks></remarks>
    private void StoreLastAffectedComponents()
    {
      //Storing the last Affected components
      ArrayList alCharts = new ArrayList(); //stores the charts (last)
      ArrayList alIndicators = new ArrayList(); //stores the indicators (last)
      foreach (ListViewItem aViewItem in lstvwAffectedComponents.Items)
      {
        // Column 1 holds the localized type name, so rows are sorted by comparing it with the
        // resource strings; rows of any other type are not stored.
        if (aViewItem.SubItems[1].Text == WSResourceLoader.LoadString("str_Chart"))
        {
          alCharts.Add(aViewItem.SubItems[0].Text);
        }
        else if (aViewItem.SubItems[1].Text == WSResourceLoader.LoadString("str_Indicator"))
        {
          alIndicators.Add(aViewItem.SubItems[0].Text);
        }
      }

      // These snapshots are what UncheckRemovedChartsIndicators later compares against.
      _WebShotsData.LastAffectedCharts = alCharts;
      _WebShotsData.LastAffectedIndicators = alIndicators;
    }

    /// <summary>
    /// Returns true when the focus map's units are known to CVUnits, and false when they are not or
    /// when any step throws.
    /// </summary>
    private bool TestMapUnits()
    {
      try
      {
        bool bResult = true;
        IMap theMap = null;
        IEnvelope pEnvelope = new EnvelopeClass();
        theMap = (IMap)ArcHelper.GetFocusMap(this.Analysis);
        ArcHelper.GetDataFrameExtent(theMap, true);
        // The map-units enum name loses its first four characters before lookup, so esriMeters is
        // looked up as Meters.
        if ((CVUnits.Instance[theMap.MapUnits.ToString().Substring(4)] == null))
        {
          bResult = false;
        }
        return bResult;
      }
      catch (Exception)
      {
        //This is totally OK, not every map will have units
        return false;
      }
    }

    /// <summary>
    /// Unchecks charts and indicators in the output lists that should no longer be reported after
    /// the affected components changed, then empties the stored snapshots.
    /// StoreLastAffectedComponents must run before the change, or the comparison sees empty lists.
    /// </summary>
    private void UncheckRemovedChartsIndicators()
    {
      ArrayList alCharts = new ArrayList(); //stores the charts
      ArrayList alIndicators = new ArrayList(); //stores the indicators
      foreach (ListViewItem aViewItem in lstvwAffectedComponents.Items)
      {
        if (aViewItem.SubItems[1].Text == WSResourceLoader.LoadString("str_Chart"))
        {
          alCharts.Add(aViewItem.SubItems[0].Text);
        }
        else if (aViewItem.SubItems[1].Text == WSResourceLoader.LoadString("str_Indicator"))
        {
          alIndicators.Add(aViewItem.SubItems[0].Text);
        }
      }

      //Checking for the charts unchecked because they are not in the last affected charts
      //which are no longer Affected components
      string sValue = null;
      // When affected components are not included, every chart and indicator currently listed as
      // affected is unchecked in the output lists.
      if (_WebShotsData.IncludeAffectedComponents == false)
      {
        foreach (String sValue_loopVariable in alCharts)
        {
          sValue = sValue_loopVariable;
          foreach (ListViewItem aViewItem in lstvwChartsOut.Items)
          {
            // The list text is trimmed but sValue is not, and only the first matching row is
            // unchecked.
            if (aViewItem.SubItems[0].Text.Trim() == sValue)
            {
              aViewItem.Checked = false;
              break;
            }
          }
        }
        foreach (String sValue_loopVariable in alIndicators)
        {
          sValue = sValue_loopVariable;
          foreach (ListViewItem aViewItem in lstvwIndicatorsOut.Items)
          {
            if (aViewItem.SubItems[0].Text.Trim() == sValue)
            {
              aViewItem.Checked = false;
              break;
            }
          }
        }
      }
      else
      {
        // Otherwise only items that were affected at the last snapshot but are no longer affected
        // get unchecked. Example: the snapshot holds Chart1 and Chart2, and now only Chart2 is
        // affected, so Chart1 is unchecked.
        foreach (string sChart in _WebShotsData.LastAffectedCharts)
        {
          sValue = sChart;
          if (!alCharts.Contains(sChart))
          {
            foreach (ListViewItem aViewItem in lstvwChartsOut.Items)
            {
              if (aViewItem.SubItems[0].Text.Trim() == sChart)
              {
                aViewItem.Checked = false;
                break;
              }
            }
          }
        }
        foreach (string sChart in _WebShotsData.LastAffectedIndicators)
        {
          if (!alIndicators.Contains(sChart))
          {
            foreach (ListViewItem aViewItem in lstvwIndicatorsOut.Items)
            {
              if (aViewItem.SubItems[0].Text.Trim() == sChart)
              {
                aViewItem.Checked = false;
                break;
              }
            }
          }
        }
      }

      // Fresh empty lists replace the snapshots, so a second call without a new snapshot unchecks
      // nothing when affected components are included.
      _WebShotsData.LastAffectedCharts = new System.Collections.ArrayList();
      _WebShotsData.LastAffectedIndicators = new System.Collections.ArrayList();
    }

    /// <summary>
    /// Returns true for an empty or whitespace-only value, treating the URL as optional. Otherwise
    /// the whole string must be an http, https or ftp address with a host of letters, digits, dots
    /// and hyphens, an optional port of one to five digits, and a remainder built from the listed
    /// characters or %XX and %uXXXX escapes. A space or a # anywhere makes it fail.
    /// </summary>
    private bool ValidateURL(String sURL)
    {
      bool bValidURL = false;
      if (sURL.Trim() != "")
      {
        Regex exp = new Regex(@"^(?:http|https|ftp)://[a-zA-Z0-9\.\-]+(?:\:\d{1,5})?(?:[A-Za-z0-9\.\;\:\@\&\=\+\$\,\?/]|%u[0-9A-Fa-f]{4}|%[0-9A-Fa-f]{2})*$",
              RegexOptions.Singleline);
        bValidURL = exp.Match(sURL).Success;
      }
      else
      {
        bValidURL = true;
      }
      return bValidURL;
    }

    /// <summary>
    /// Strips characters not allowed in a folder name from the text box, keeping the caret where it
    /// was, or at the end if the text became shorter than that position.
    /// </summary>
    private void VerifyDirectory(TextBox ctl)
    {
      ArrayList theInChars = new ArrayList();
      int iDiff = 0;
      iDiff = ctl.SelectionStart;
      ctl.Text = GetCleanDirectoryName(ctl.Text);

      // Assigning Text moves the caret, so the saved position is restored and clamped to the new
      // length. Example: caret at 10, text shortened to 8 characters, caret goes to 8.
      if ((ctl.Text.Length < iDiff))
      {
        ctl.SelectionStart = ctl.Text.Length;
        return;
      }
      if ((iDiff >= 0))
      {
        ctl.SelectionStart = iDiff;
        return;
      }
    }

    /// <summary>
    /// Forces numeric text while ignoring empty entries.
    /// </summary>
    private void VerifyNumeric(TextBox ctl)
    {
      VerifyNumeric(ctl, true);
    }

    /// <summary>
    /// Forces the text box content to numeric form through StringMod.ForceNumeric, line by line for
    /// a multiline box, then restores the caret the same way as VerifyDirectory.
    /// </summary>
    private void VerifyNumeric(TextBox ctl,
        bool bIgnoreEmpty)
    {
      ArrayList alValues = new ArrayList();
      String sValue = null;
      int iDiff = 0;
      iDiff = ctl.SelectionStart;

      if (ctl.Multiline)
      {
        foreach (Object sValueIn in GUIHelper.SplitString(ctl.Text, true))
        {
          sValue = StringMod.ForceNumeric((String)sValueIn, bIgnoreEmpty);
          alValues.Add(sValue);
        }
        ctl.Text = "";
        foreach (String sValueOut in alValues)
        {
          // Each line is written back followed by a newline, so a multiline box always ends with
          // one.
          ctl.Text = ctl.Text + sValueOut + Environment.NewLine;
        }
      }
      else
      {
        ctl.Text = StringMod.ForceNumeric(ctl.Text, bIgnoreEmpty);
      }
      if ((ctl.Text.Length < iDiff))
      {
        ctl.SelectionStart = ctl.Text.Length;
        return;
      }
      if ((iDiff >= 0))
      {
        ctl.SelectionStart = iDiff;
        return;
      }
    }

    /// <summary>
    /// Strips commas and quote characters from the text box and restores the caret, clamped to the
    /// new length.
    /// </summary>
    private void VerifyWebSafe(TextBox ctl)
    {
      ArrayList theInChars = new ArrayList();
      int iDiff = 0;
      iDiff = ctl.SelectionStart;
      ctl.Text = GetCleanValue(ctl.Text);

      if ((ctl.Text.Length < iDiff))
      {
        ctl.SelectionStart = ctl.Text.Length;
        return;
      }
      if ((iDiff >= 0))
      {
        ctl.SelectionStart = iDiff;
        return;
      }
    }
  } //WebShotsWizard
} //RenmeLix.WebShots
