using System;
using System.Collections;

namespace RenmeLix.Sketch
{
	/// <summary>
	/// A list of persistable objects saved as one "Item" folder each, named by the item's class id,
	/// from which Load makes the item again.
	/// </summary>
	public abstract class PersistCollectionBase : IPersistXml, IEnumerable
	{
		private ArrayList _List = new ArrayList();

		protected ArrayList List
		{
			get { return _List; }
		}

		public int Count
		{
			get { return _List.Count; }
		}

		public IEnumerator GetEnumerator()
		{
			return _List.GetEnumerator();
		}

		public abstract Guid ClassID { get; }

		public virtual void Save(XmlSerializeContext context)
		{
			XmlSerializeContext folder;
			foreach (IPersistXml item in _List)
			{
				folder = context.AddFolder("Item");
				folder.AddAttribute("type", XmlPersist.GetTypeName(item));
				item.Save(folder);
			}
		}

		public virtual void Load(XmlSerializeContext context)
		{
			IPersistXml item;
			_List.Clear();
			foreach (XmlSerializeContext folder in context.GetFolders("Item"))
			{
				item = (IPersistXml)XmlPersist.CreateInstance(folder.GetAttribute("type"));
				item.Load(folder);
				_List.Add(item);
			}
		}
	}
}
