/*
 * Keeps an analysis's categories, including one protected category named General. Initialize
 * creates General when the collection is empty, and General cannot be renamed or removed. Category
 * changes raise the analysis's added, removed and renamed events. SyncIndexes renumbers each
 * category's Index to its position after inserts and deletes.
 */
using System;
using System.Collections;

using RenmeLix.Utility;

namespace RenmeLix.Analysis
{
  internal class CVCategories : CVComponentCollectionBase, ICVCategoryCollection
  {
    private ICVAnalysis _Analysis;
    public const string EMPTY_NAME = "General";

    public CVCategories(ICVAnalysis Analysis)
    {
      _Analysis = Analysis;
    }

    public void Initialize()
    {
      if (Count == 0)
      {
        NewCategory(CVCategories.EMPTY_NAME);
      }
    }

    public void Dispose()
    {
      ClearCategories();
      _Analysis = null;
    }

    private ICVAnalysis Analysis { get { return _Analysis; } }
   /// <summary>
   /// Returns a snapshot copied under the collection's lock; later changes do not appear in it.
   /// </summary>
   private ArrayList GetCategoryNames()
    {
      System.Collections.ArrayList newNameArray = new System.Collections.ArrayList();
      lock (this.SyncRoot)
      {
        foreach(CVCategory c in this)
        {
          newNameArray.Add(c.Name);
        }
      }
      return newNameArray;
    }

    /// <summary>
    /// After adding, the new category is set to index 0, and SyncIndexes then renumbers all
    /// categories in enumeration order. The returned name is the one from GetValidName, which is
    /// the name actually stored.
    /// </summary>
    public string NewCategory(string Name)
    {
      RenmeLix.Utility.LogFile.Log("New category (CVCategories::NewCategory)");
      Name = this.GetValidName(Name);
      CVCategory c = new CVCategory(this.Analysis, Name, 0);
      base.Add(c);
      base.SetIndex(c, 0);
      this.SyncIndexes();
      this.Analysis.RaiseComponentAdded(new ComponentEventArgs(c));
      return Name;
    }

    private void DeleteCategory(ICVCategory cat)
    {
      if (cat != null)
      {
        // An empty name or General is refused, which preserves the default category that
        // Initialize guarantees.
        if (cat.Name == "" | cat.Name == EMPTY_NAME)
        {
          throw (new AnalysisException("Cannot delete the empty category", ecv_ErrorLevel.Critical));
        }
        RenmeLix.Utility.LogFile.Log("Delete category (CVCategories::DeleteCategory)");
        base.Remove(cat);
        this.SyncIndexes();
        this.Analysis.RaiseComponentRemoved(new ComponentEventArgs(cat));
        this.Analysis.Dirty = true;
      }
    }

    /// <summary>
    /// Sets each category's Index to its position in enumeration, writing only the ones that
    /// differ.
    /// </summary>
    private void SyncIndexes()
    {
      int i = 0;
      lock (this.SyncRoot)
      {
        foreach (CVCategory c in this)
        {
          if (c.Index != i)
          {
            c.Index = i;
          }
          i++;
        }
      }
    }

    public string RenameCategory(object Key, string NewName)
    {
      ICVCategory cat = this[Key];

      if (cat != null)
      {
        string oldName = cat.Name;

        if (oldName != NewName)
        {

          if (oldName == "" | oldName == EMPTY_NAME)
          {
            throw (new AnalysisException("Cannot rename the general category", ecv_ErrorLevel.Critical));
          }

          RenmeLix.Utility.LogFile.Log("Rename category (CVCategories::RenameCategory)");

          // A change of case only, such as Roads to roads, skips GetValidName and is applied as
          // given. General cannot be renamed, and an unknown key returns an empty string.
          if (oldName.ToLower() != NewName.ToLower())
          {
            NewName = this.GetValidName(NewName);
          }

          cat.Name = NewName;
          this.Analysis.RaiseComponentRenamed(new ComponentRenamedEventArgs(oldName, cat));
          this.Analysis.Dirty = true;
        }

        return cat.Name;
      }
      else
      {
        return "";
      }
    }

    internal void ClearCategories()
    {
      this.Clear();
    }

    public ICollection CategoryNames
    {
      get
      {
        return this.GetCategoryNames();
      }
    }

    public string EmptyName
    {
      get
      {
        return EMPTY_NAME;
      }
    }

    public override void Add(ICVAnalysisComponent Item)
    {
      if (!(Item is ICVCategory))
      {
        throw new ArgumentException("Item must be type ICVCategory");
      }

      ICVCategory cat = (ICVCategory)Item;
      // Appends with Index set to the count before adding, so 3 existing categories give the new
      // one index 3. Other categories are not renumbered.
      cat.Index = this.Count;
      base.Add(Item);
      this.Analysis.RaiseComponentAdded(new ComponentEventArgs(cat));
    }

    public ICVCategory this[object Key]
    {
      get
      {
        return (ICVCategory)base[Key];
      }
    }

    /// <summary>
    /// Removal goes through DeleteCategory, so General stays protected and the analysis is marked
    /// dirty.
    /// </summary>
    public override void Remove(object Key)
    {
      this.DeleteCategory(this[Key]);
    }
  }

}
