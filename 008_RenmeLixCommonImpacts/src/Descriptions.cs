using System;
using System.Collections;

namespace RenmeLix.CommonImpacts
{
	/// <summary>
	/// A collection of <c>CIDescription</c> objects.
	/// </summary>
	public class CIDescriptions: CollectionBase
	{
		/// <summary>
		/// Constructs a new instance of <c>CIDescriptions</c>.
		/// </summary>
		public CIDescriptions()
		{}

		/// <summary>
		/// Adds a new <c>CIDescription</c> object to the instance of <c>CIDescriptions</c>.
		/// </summary>
		/// <param name="item">The object of the new element.</param>
		public void Add(CIDescription item)
		{
			InnerList.Add(item);
		}

		/// <summary>Adds a new <c>CIDescription</c> object to the instance of <c>CIDescriptions</c>.</summary>
		/// <param name="key">The key code for the description entry.</param>
		/// <param name="description">The description text of the entry.</param>
		public void Add(string key, string description)
		{
			InnerList.Add(new CIDescription(key, description));
		}

		/// <summary>
		/// Adds a new <c>CIDescription</c> object to the instance of <c>CIDescriptions</c> using the key, name and description fields.
		/// </summary>
		/// <param name="key">The key or identifier to the description.</param>
		/// <param name="name">The display name of the description.</param>
		/// <param name="description">The description of the key or identifier.</param>
		public void Add(string key, string name, string description)
		{
			// The key is given first here, but the constructor expects the name first; the order
			// is swapped on purpose.
			InnerList.Add(new CIDescription(name, key, description));
		}

		/// <summary>
		/// Tests to see if a specified key exists in the collection.
		/// </summary>
		/// <param name="key">The key to look for.</param>
		public bool ContainsKey(string key)
		{
			// Linear scan; with duplicate keys, the first match is the one found.
			return this[key] != null;
		}

		/// <summary>
		/// Clones this entire colleciton of CIDescription references;
		/// </summary>
		public CIDescriptions Clone()
		{
			CIDescriptions collection = new CIDescriptions();
			foreach (CIDescription desc in this.InnerList)
			{
				// Goes through the three-argument constructor, whose "Attribute: " check can do
				// nothing more because a name with that prefix already contains "attribute".
				collection.Add(desc.Clone());
			}
			return collection;
		}

		/// <summary>
		/// Gets the stored value of the dictionary entry.
		/// </summary>
		public CIDescription this[int index]
		{
			get
			{
				// Indexes past the end give null, but a negative index reaches the list and
				// throws.
				if (index < this.InnerList.Count)
					return (CIDescription) this.InnerList[index];
				else
					return null;
			}
		}

		/// <summary>
		/// Gets a stored value of the dictionary entry.
		/// </summary>
		public CIDescription this[string key]
		{
			get
			{
				foreach (CIDescription desc in this.InnerList)
				{
					// Ordinal, case-sensitive match. Two nulls also match, since string.Compare
					// puts null equal to null.
					if (string.Compare(desc.Key, key) == 0)
						return desc;
				}
				return null;
			}
		}
	}

	/// <summary>
	/// A definition of a common impacts component, including its Url,
	/// Name, Key, and Description
	/// </summary>
	[Serializable]
	public class CIDescription
	{
		/// <summary>
		/// Creates a new instance of <c>CIDescription</c>.
		/// </summary>
		public CIDescription() : this("", "", ""){}
		/// <summary>
		/// Constructs a new instance of a description. The key passed to control the selection of the 
		/// resource or string, and the resolution of the component name.
		/// </summary>
		/// <param name="key">The key that is concatenated with a prefix for the purposes of retrieving a name from the resource <resource>CommonImpacts.xml</resource></param>
		/// <param name="description">The description of the key (used as a param to <c>CIDescription(<i>component name</i>, <i>component key</i>, <i>description</i>).</c></param>
		public CIDescription(string key, string description) : this(CIResourceLoader.CreateString(key, ""), key, description) {}

		/// <summary>
		/// Constructs a new instance of a description.
		/// </summary>
		/// <param name="componentName"> The name of the component.</param>
		/// <param name="componentKey"> The unique key of the component.</param>
		/// <param name="description"> The description of the component.</param>
		/// <remarks>Updated 10/29/2008 to support presenting attributes with the same description as their corresponding attribute group.</remarks>
		public CIDescription(string componentName, string componentKey, string description)
		{
			this._name = componentName;
			this._key = componentKey;
			this._description = description;
			// Adds the prefix only when the name does not already contain "attribute" in any case,
			// so building a name again never adds a second prefix. A null key or name throws here.
			if (this._key.Contains("_attribute_") && this._name.IndexOf("attribute", StringComparison.InvariantCultureIgnoreCase) < 0)
			{
				this._name = this._name.Insert(0, "Attribute: ");
			};
		}

		/// <summary>
		/// The unique key for the description.
		/// </summary>
		public string Key
		{
			get { return this._key; }
			set { this._key = value; }
		}

		/// <summary>
		/// The display name of the description.
		/// </summary>
		public string Name
		{
			get { return this._name; }
			set { this._name = value; }
		}

		/// <summary>
		/// A textual description of the assumpton.
		/// </summary>
		public string Description
		{
			get { return this._description; }
			set
			{ 
				// Null is stored as empty, so Description never returns null, but the constructor
				// can still store null straight into the field.
				if(string.IsNullOrEmpty(value))
					this._description = "";
				else
					this._description = value;
			}
		}

		/// <summary>
		/// Creates a deep copy (clone) of this Assumption object.
		/// </summary>
		/// <returns>The object reference to a new instance of the clone.</returns>
		public CIDescription Clone()
		{
			return new CIDescription(this.Name, this.Key, this.Description);
		}

		/// <summary>
		/// Converts the key value into the stored default description.
		/// </summary>
		public string GetSystemDefaultDescription()
		{
			string resKey; // the resource key to use
			// Keys with "_attribute_" map to "str_description_atr…". All others map from
			// "str_commonimpact…" to "str_description_ind…". A key with neither prefix is looked
			// up unchanged.
			if( this._key.Contains("_attribute_") )
			{
				resKey = _key.Replace("str_attribute","str_description_atr");
			}
			else
			{
				resKey = _key.Replace("str_commonimpact","str_description_ind");
			}

			return CIResourceLoader.LoadString(resKey);
		}

		/// <summary>
		/// Restores the default description for this key or identifier.
		/// </summary>
		public void RestoreSystemDefaults()
		{
			this.Description = this.GetSystemDefaultDescription();
		}

        #region private
        private string _name;
        private string _description;
        private string _key;
        #endregion

	}
}
