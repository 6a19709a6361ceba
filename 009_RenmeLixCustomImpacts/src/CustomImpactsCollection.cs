/*
 * A typed, data-bindable list of CustomImpact objects built on CollectionBase's inner list. Adds,
 * removes, indexed sets and clears pass through CollectionBase's hooks. The pre-hooks reject any
 * value that isn't a CustomImpact with ArgumentException. The post-hooks raise ListChanged with
 * ItemAdded, ItemDeleted, ItemChanged or Reset so bound views can refresh. ApplySort reorders the
 * inner list with StringPropertyComparer, which compares the chosen property's values as strings,
 * and then signals Reset.
 */
using System;
using RenmeLix.Analysis;        // Interfaces to the RenmeLix Analysis (Scenario 360) object model.
using System.Collections;			    // For ArrayList and related types.
using System.ComponentModel;	    // For BindingList<T> and related types. 
using ESRI.ArcGIS.Geodatabase;

namespace RenmeLix.CustomImpacts
{
	// This is the collection of Custom Impacts.
	public class CustomImpactsCollection : CollectionBase, IBindingList
	{
		
		public int Add(CustomImpact value)
		{
			return(List.Add(value));
		}

		/// <summary>
		/// A linear scan that returns true at the first item whose ArcLayerID matches and false for
		/// an empty collection; Add does not stop duplicate IDs, so several items may match.
		/// </summary>
		public bool ContainsItem(int ArcLayerID)
		{
			foreach (CustomImpact item in this)
			{
				if (item.ArcLayerID == ArcLayerID)
				{
					return(true);
				}
			}
			return(false);
		}

		public CILayerItem GetItem(string sLayerName)
		{
			return(null);
		}

		public virtual CustomImpact this[int index]
		{
			get {return ((CustomImpact)(List[index]));}
			set {List[index] = value;}
		}

		public virtual void Remove(CustomImpact value)
		{
			List.Remove(value);
		}
		/// <summary>
		/// Every change notification in this class funnels through here, and nothing is raised when
		/// no handler is attached.
		/// </summary>
		protected virtual void OnListChanged(ListChangedEventArgs ev)
		{
			if (this.ListChanged != null)
			{
				ListChanged(this, ev);
			}
		}

		protected override void OnClearComplete()
		{
			OnListChanged(new ListChangedEventArgs(ListChangedType.Reset, -1));
		}

		/// <summary>
		/// This check runs before the item enters the list, so a wrong type throws and leaves the
		/// collection unchanged.
		/// </summary>
		protected override void OnInsert(int index, object value)
		{
			if (! (value is CustomImpact))
			{
				throw new ArgumentException("value must be of type CustomImpact.", "value");
			}			
		}

		protected override void OnInsertComplete(int index, object value)
		{
			OnListChanged(new ListChangedEventArgs(System.ComponentModel.ListChangedType.ItemAdded, index));
		}

		protected override void OnRemove(int index, object value)
		{
			if (! (value is CustomImpact))
			{
				throw new ArgumentException("value must be of type CustomImpact.", "value");
			}
		}

		protected override void OnRemoveComplete(int index, object value)
		{
			OnListChanged(new ListChangedEventArgs(System.ComponentModel.ListChangedType.ItemDeleted, index));
		}

		protected override void OnSet(int index, object oldValue, object newValue)
		{
			if (! (newValue is CustomImpact))
			{
				throw new ArgumentException("newValue must be of type CustomImpact.", "newValue");
			}
		}

		/// <summary>
		/// Reference comparison; assigning the same instance back raises no event, and a
		/// replacement is reported as ItemChanged.
		/// </summary>
		protected override void OnSetComplete(int index, object oldValue, object newValue)
		{
			if (oldValue != newValue)
			{
				OnListChanged(new ListChangedEventArgs(ListChangedType.ItemChanged, index));
			}
		}

		protected override void OnValidate(object value)
		{
			if (! (value is CustomImpact))
			{
				throw new ArgumentException("value must be of type CILayerItem.");
			}
		}

		// private member variables for sorting
		private ListSortDirection _SortDirection;
		private PropertyDescriptor _SortProperty;

		// IBindingList Members 
		public bool AllowEdit
		{
			get {return(true);}
		}

		public bool AllowNew
		{
			get {return(false);}
		}

		public bool AllowRemove
		{
			get {return(true);}
		}

		public bool SupportsChangeNotification
		{
			get {return(true);}
		}

		public bool SupportsSearching
		{
			get {return(false);}
		}

		public bool SupportsSorting
		{
			get {return(true);}
		}

		public event ListChangedEventHandler ListChanged;

		public bool IsSorted
		{
			get {return(false);}
		}

		public ListSortDirection SortDirection
		{
			get {throw new NotSupportedException();}
		}

		public PropertyDescriptor SortProperty
		{
			get {return(null);}
		}


		public void AddIndex(PropertyDescriptor prop)
		{
			// If an application code calls AddIndex, throw an exception.
			throw new NotSupportedException();
		}

		public object AddNew()
		{
			// If an application code calls AddNew, throw an exception.
			throw new NotSupportedException();
		}

		/// <summary>
		/// Sorting goes through InnerList rather than List, so the per-item insert and remove hooks
		/// don't fire. The single Reset afterwards tells bound views to reload everything. The sort
		/// is not stable, so items with equal strings may change their relative order.
		/// </summary>
		public void ApplySort(PropertyDescriptor prop, ListSortDirection direction)
		{
			// Sort the list
			_SortProperty = prop;
			_SortDirection = direction;
			InnerList.Sort(new StringPropertyComparer(prop, direction));
			OnListChanged(new ListChangedEventArgs(ListChangedType.Reset, -1));
		}

		public int Find(PropertyDescriptor prop, object key)
		{
			throw new NotSupportedException();
		}

		public void RemoveIndex(PropertyDescriptor prop)
		{
			// Disble RemoveIndex
			throw new NotSupportedException();
		}

		/// <summary>
		/// This only signals Reset; the items keep the order the last ApplySort left them in.
		/// </summary>
		public void RemoveSort()
		{
			OnListChanged(new ListChangedEventArgs(ListChangedType.Reset, -1));
		}
	}	

	// Compares items by the string value of a property.
	internal class StringPropertyComparer : IComparer
	{
		private PropertyDescriptor _Property;
		private ListSortDirection _Direction;

		public StringPropertyComparer(PropertyDescriptor prop, ListSortDirection direction)
		{
			_Property = prop;
			_Direction = direction;
		}

		/// <summary>
		/// A null property value compares as an empty string, so with Ascending the values null,
		/// "B" and "A" sort to null, "A", "B". Descending swaps the operands rather than negating
		/// the result. Because values compare as text, 10 sorts before 9.
		/// </summary>
		public int Compare(Object x, Object y)
		{
			x = _Property.GetValue(x);
			y = _Property.GetValue(y);
			string sX = null;
			string sY = null;

			if (x == null)
				sX = "";
			else
				sX = x.ToString();

			if (y == null)
				sY = "";
			else
				sY = y.ToString();
			
			if (_Direction == ListSortDirection.Ascending)
				return(sX.CompareTo(sY));
			else
				return(sY.CompareTo(sX));
		}
	}
}
