using System;
using System.ComponentModel;
using System.Collections;
using RenmeLix.Analysis;

namespace RenmeLix.AnalysisUI
{
	/// <summary>
	/// Represents a collection of Analysis components that are bindable to a datagrid or combobox 
	/// for the purposes of presenting, sorting and filtering the items.
	/// </summary>
	internal class BindingListBase : CollectionBase, IBindingList
	{
		/// <summary>
		/// Set by ApplySort and never cleared, because RemoveSort keeps the current order;
		/// AddComponent relies on it to re-sort each newly added item.
		/// </summary>
		protected bool _bSorted= false;
		protected PropertyDescriptor _SortProperty = null;
		protected ListSortDirection _SortDirection = ListSortDirection.Ascending;
		/// <summary>
		/// Activator creates this type both for new rows in AddComponent and for copies made by
		/// FilterList, so each subclass must set it to a list-item type with a constructor that
		/// takes a single component.
		/// </summary>
		protected Type _listItemType;
		/// <summary>
		/// List of filters to be applied to this collection
		/// </summary>
		protected Filters _filters = new Filters();


		public BindingListBase():
			base()
		{
			// With typeof(object), a field filter looks up properties on object and AddComponent
			// produces nothing, so only subclasses that replace this type are fully usable.
			_listItemType = typeof(object);//default to something universal
		}

		/// <summary>
		/// This event is raised to indicate that the component list has changed
		/// </summary>
		public event ListChangedEventHandler ListChanged;

		/// <summary>
		/// Raises the <c>ListChanged</c> event
		/// </summary>
		/// <param name="e">Information about the change</param>
		virtual protected void OnListChanged(ListChangedEventArgs e)
		{
			if(ListChanged != null)
			{
				ListChanged(this, e);
			}
		}

		//start IBindingList
		/// <summary>
		/// This collection supports inline edits
		/// </summary>
		public bool AllowEdit
		{
			get
			{
				return true;
			}
		}

		/// <summary>
		/// This collection does not support inline add operations
		/// </summary>
		public bool AllowNew
		{
			get
			{
				return false;
			}
		}

		/// <summary>
		/// This collection supports removal of items
		/// </summary>
		public bool AllowRemove
		{
			get
			{
				return true;
			}
		}

		/// <summary>
		/// Attempts to sort the collection using a comparison dictated by the supplied
		/// property descriptor and a sorting direction.
		/// </summary>
		/// <param name="prop">The property used as the basis for the sort comparison</param>
		/// <param name="direction">Indicates a sort order of ascending or descending </param>
		public void ApplySort(System.ComponentModel.PropertyDescriptor prop, System.ComponentModel.ListSortDirection direction)
		{
			// The comparer is picked by the property's declared type; any type not listed falls
			// back to string comparison, so an enum or DateTime column is ordered by its text.
			IComparer propComp = null;
			//first setup the comparison object so that we're able to sort the values according
			//to the property type of interest
			if(prop.PropertyType == typeof(string))
			{//the propertyDescriptor has the Sort method, but it doesn't seem to do what we want
				propComp = new StringPropertyComparer(prop, direction);
			}
			else if(prop.PropertyType == typeof(int) ||
				prop.PropertyType == typeof(long) ||
				prop.PropertyType == typeof(short))
			{
				propComp = new IntegerPropertyComparer(prop, direction);
			}
			else if(prop.PropertyType == typeof(bool))
			{
				propComp = new BooleanPropertyComparer(prop, direction);
			}
			else if(prop.PropertyType == typeof(double) ||
				prop.PropertyType == typeof(float))
			{
				propComp = new DoublePropertyComparer(prop, direction);
			}
			else 
			{//some weird type of property (probably a class or array or something), use
				//default string comparison
				propComp = new StringPropertyComparer(prop, direction);
			}

			// The sort settings are recorded before the sort runs, so they stay set even if the
			// comparer throws partway through.
			_SortProperty = prop;
			_SortDirection = direction;
			_bSorted = true;
			//perform the sort
			object[] itemArray = InnerList.ToArray();
			// indexes travels with itemArray as a key array, so that afterwards indexes[k] holds
			// the original position of the item now at k.
			int[] indexes = new int[itemArray.Length];//indexes into the item array

			//remember the original position of each item
			for(int i = 0; i < itemArray.Length; i++)
			{
				indexes[i] = i;
			}

			//now begin figuring out which items need to be sorted with a secondary comparer
			Array.Sort(itemArray, indexes, propComp);

			//traverse the main sorted array
			for(int i = 0; i < itemArray.Length; )
			{
				//for each element in the main sorted comparer
				//find the range of elements in the list that are equal to this element and sort the ranges 
				//internally by secondary comparison
				int nNext = i + 1;
				bool bTie = false;

				//go through and find duplicates
				while(nNext < itemArray.Length)
				{//& add the duplicates to a list that will be sorted first
					if(propComp.Compare(itemArray[i], itemArray[nNext]) == 0)
					{
						nNext++;
						bTie = true;
					}
					else
					{
						break;
					}
				}

				if(bTie == true)
				{
					// Sorting the run by original index puts ties back in insertion order. For
					// example, if three items tie at positions 4, 5 and 6 with original indexes 9,
					// 2 and 7, they are reordered to 2, 7 and 9.
					Array.Sort(indexes, itemArray, i, nNext - i);
				}
				i = nNext;
			}

			// The sorted items replace the contents in place, so the list keeps its identity for
			// any bound control.
			this.InnerList.Clear();
			this.InnerList.AddRange(itemArray);
			//let listeners know that the collection has changed
			OnListChanged(new ListChangedEventArgs( ListChangedType.Reset, -1));
		}

		/// <summary>
		/// Indicates whether or not the ListItem is sorted using
		/// a particular set of properties.
		/// </summary>
		public bool IsSorted
		{
			get
			{
				return _bSorted;
			}
		}

		/// <summary>
		/// Not supported (the current order of the listItems is kept)
		/// </summary>
		public void RemoveSort()
		{
		}

		/// <summary>
		/// Indicates whether or not items are sorted in ascending or descending
		/// order.
		/// </summary>
		public ListSortDirection SortDirection
		{
			get
			{
				return _SortDirection;
			}
		}

		/// <summary>
		/// Indicates the property used to sort the ListItems
		/// </summary>
		public PropertyDescriptor SortProperty
		{
			get
			{
				return _SortProperty;
			}
		}

		/// <summary>
		/// Indicates whether or not this collecion supports change notifications
		/// </summary>
		public bool SupportsChangeNotification
		{
			get
			{
				return true;
			}
		}

		/// <summary>
		/// Indicates whether or not this list supports searching (no it does not
		/// support searching)
		/// </summary>
		public bool SupportsSearching
		{
			get
			{
				return false;
			}
		}

		/// <summary>
		/// Indicates whether or not this component supports sorting (yes it does)
		/// </summary>
		public bool SupportsSorting
		{	
			get
			{
				return true;
			}
		}

		/// <summary>
		/// Adds an index for the specified property name
		/// </summary>
		/// <param name="property">The property for which to build an index</param>
		/// <remarks>not supported (operation will throw an exception)</remarks>
		public void AddIndex(PropertyDescriptor property)
		{
			throw(new System.NotSupportedException());
		}

		/// <summary>
		/// Adds a new component to the list, setting default values as needed
		/// </summary>
		/// <returns>An object that represents the new ListItem created</returns>
		/// <remarks>Not Supported (operation will throw an exception)</remarks>
		public object AddNew()
		{
			throw(new System.NotSupportedException());
		}

		/// <summary>
		/// Locates the component who's property has a value of the specified key 
		/// within the collection.
		/// </summary>
		/// <remarks>Not Supported (operation will throw an exception)</remarks>
		public int Find(PropertyDescriptor prop, object key)
		{
			throw(new System.NotSupportedException());
		}

		/// <summary>
		/// Removes a property index that was previously added (not supported!)
		/// </summary>
		/// <param name="prop"></param>
		public void RemoveIndex(PropertyDescriptor prop)
		{
			throw(new System.NotSupportedException());
		}
		//end IBindingList


		/// <summary>
		/// Adds a filter for the specified grid column.  This filter will
		/// be applied when the user calls FilterList() to filter the collection
		/// </summary>
		/// <param name="field">A CVGridControlField, the underlying field will be filtered</param>
		/// <param name="filterValue">The filter value</param>
		virtual public void AddFilter(CVGridControlField field, string filterValue)
		{
			// The column's ToString() is used as the property name, so it must match a public
			// property on _listItemType, or the ItemFilter constructor throws.
			_filters.Add(new ItemFilter(_listItemType, field.ToString(), (filterValue as object))); 
		}

		/// <summary>
		/// Removes all filters (resets FilterList() to return entire collection)
		/// </summary>
		public void ClearFilters()
		{
			_filters.Clear();
		}

		/// <summary>
		/// Adds a filter to filter items in this list that are associated with 
		/// the given ICVElement via the given linktype.  
		/// </summary>
		/// <param name="element">The element to use in filtering this list</param>
		/// <param name="linkType">The link type</param>
		/// <remarks>Typically this is used to filter a list such that it only contains items that are
		/// associated via the supplied linktype.  For instance to filter a list of indicators to include
		/// only those that are used to symbolize a layer:<br /><br />
		/// 
		/// myIndicatorList.AddFilter(myLayer, ecv_LinkType.ecv_SymbolFor);</remarks>
		public void AddFilter(ICVElement element, ecv_LinkType linkType)
		{
			_filters.Add(new ItemFilter(element, linkType));
		}


		/// <summary>
		/// Filters the list according to the filters that have been applied to it.
		/// If no filters have been applied, returns the entire list.
		/// </summary>
		/// <returns>A copy of the currently filtered list</returns>
		public BindingListBase FilterList()
		{
			// The copy is created with the runtime type's parameterless constructor, so every
			// subclass needs one. The copy carries neither the filters nor the sort state.
			BindingListBase ret = Activator.CreateInstance((this.GetType())) as BindingListBase;
			lock(this.InnerList)
			{
				// Filters combine with AND: an item is kept only if every filter matches it, and
				// with no filters every item is kept.
				foreach(object o in this.InnerList)
				{
					bool bAdd = true;
					lock(_filters)
					{
						foreach(ItemFilter f in _filters)
						{
							if(f.GetMatch(o) != true)
							{
								bAdd = false;
								break;
							}
						}
					}
					if(bAdd == true)
					{
						ret.InnerList.Add(o);
					}
				}
			}
			return ret;
		}

		/// <summary>
		/// Gets the <strong>IComponentListItem</strong> that represents the specified analysis component, if it exists
		/// in this list
		/// </summary>
		/// <param name="component">The component being requested</param>
		/// <returns>A reference to the component list item, or null if it's not in the list</returns>
		public IComponentListItem GetItem(ICVAnalysisComponent component)
		{
			lock(InnerList)
			{
				foreach(IComponentListItem listItem in InnerList)
				{
					// Components are compared by reference, not by Equals.
					if(listItem.Component == component)
					{
						return listItem;
					}
				}
			}
			return null;
		}


		/// <summary>
		/// Gets the zero-based index that the given item is located at in this list
		/// </summary>
		/// <param name="listItem">The item in which to ret</param>
		/// <returns>Zero-based index value of the ListItem, or -1 if it is not in the collection</returns>
		public int IndexOf(IComponentListItem listItem)
		{
			return IndexOf(listItem.Component);
		}

		/// <summary>
		/// Gets the zero-based index that the given component is located at in this list
		/// </summary>
		/// <param name="component">The Component in which to look</param>
		/// <returns>Zero-based index of the ListItem, or -1 if it is not in the collection</returns>
		public int IndexOf(ICVAnalysisComponent component)
		{
			lock(InnerList)
			{
				for(int i=0; i < InnerList.Count; i++)
				{
					// The list is assumed to hold only IComponentListItem entries; any other entry
					// makes the cast return null and throws on .Component.
					if((InnerList[i] as IComponentListItem).Component == component)
					{
						return i;
					}
				}
			}
			return -1;
		}

		/// <summary>
		/// Sets the index of the given element to a new numeric position
		/// </summary>
		/// <param name="listItem">The item to re-index</param>
		/// <param name="newIndex">The numeric index value to set this item to</param>
		public void SetIndex(IComponentListItem listItem, int newIndex)
		{
			// Any index outside 0..Count-1 is silently ignored. After the item is removed, the
			// list has one fewer entry, so newIndex then refers to the shortened list.
			if(newIndex < InnerList.Count && newIndex >= 0)
			{
				lock(InnerList)
				{
					//old index
					InnerList.Remove(listItem);
					//new index
					InnerList.Insert(newIndex, listItem);
				}
			}

		}

		/// <summary>
		/// Attempts to add the specified component to the list, if it is not already in the list.
		/// If a new item is added to a sorted collection, the sort is reapplied.
		/// </summary>
		/// <param name="component"></param>
		/// <returns><strong>IComponentListItem</strong> object that was added to the list, or null
		/// if the item is already in the list</returns>
		virtual public IComponentListItem AddComponent(ICVAnalysisComponent component)
		{
			IComponentListItem member = GetItem(component);
			if(member == null)
			{
				// Returns null when the item type is not an IComponentListItem; otherwise at most
				// one row is kept per component.
				member = Activator.CreateInstance(_listItemType, new object[]{component}) as IComponentListItem;
				if(member != null)
				{
					int nIndex;
					lock(InnerList)
					{
						nIndex = InnerList.Add(member);
					}
					//make sure that the item is in the correct place
					if(_bSorted)
					{
						// The entire list is re-sorted on each add, so adding n items to a sorted
						// list costs n full sorts.
						ApplySort(_SortProperty, _SortDirection);
					}
					else
					{
						OnListChanged(new ListChangedEventArgs(ListChangedType.ItemAdded, nIndex));
					}
					return member;
				}
			}
			return null;
		}

		/// <summary>
		/// Attempts to remove an item matching the specified component from the collection
		/// </summary>
		/// <param name="component">The component that refers to this item</param>
		/// <returns>True if the component was removed from the collection, false if it was 
		/// not found or the removal failed</returns>
		public bool RemoveComponent(ICVAnalysisComponent component)
		{
			IComponentListItem listItem = GetItem(component);
			if(listItem != null)
			{
				int nIndex;
				lock(InnerList)
				{
					// Removal raises ListChanged once the item is gone from the list.
					nIndex = InnerList.IndexOf(listItem);
					InnerList.Remove(listItem);
				}
				OnListChanged(new ListChangedEventArgs(ListChangedType.ItemDeleted, nIndex));
				return true;
			}
			return false;
		}

		public Type ListItemType
		{
			get { return _listItemType; }
		}
	}
}
