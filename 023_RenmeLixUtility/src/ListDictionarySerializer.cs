using System;
using System.Collections;
using System.Collections.Specialized;
using System.Xml;

namespace RenmeLix.Utility
{
	/// <summary>
	/// Covers a specific case, applying to most analysis related serialization cases
	/// Not meant to be application general, just sufficient for our needs
	/// to serialize supported objects (saved view states).
	/// </summary>
	public class ListDictionarySerializer
	{
		/// <summary>
		/// The output has one root Value element. Every node records its runtime type's full name
		/// so UnSerialize can rebuild it.
		/// </summary>
		public static string Serialize(ListDictionary d)
		{
			XmlDocument doc = new XmlDocument();
			doc.AppendChild(ToXML(d, doc));
			return doc.OuterXml;
		}

		private static XmlNode ToXML(object obj, XmlDocument doc)
		{
			XmlElement node = doc.CreateElement("Value");
			if (obj == null)
				return node;
			node.SetAttribute("Type", obj.GetType().FullName);

			// IDictionary is tested before ICollection because dictionaries are also collections.
			if (obj is IDictionary)
			{
				IDictionary id = (IDictionary)obj;
				lock (id.SyncRoot)
				{
					foreach (object key in id.Keys)
					{
						XmlElement e = doc.CreateElement("Entry");
						XmlElement keyE = doc.CreateElement("Key");
						keyE.AppendChild(ToXML(key, doc));
						e.AppendChild(keyE);
						e.AppendChild(ToXML(id[key], doc));
						node.AppendChild(e);
					}
				}
			}
			else if (obj is ICollection)
			{
				ICollection il = (ICollection)obj;
				node.SetAttribute("Count", il.Count.ToString());
				lock (il.SyncRoot)
				{
					foreach (object thing in il)
						node.AppendChild(ToXML(thing, doc));
				}
			}
			else
			{
				// Any other value is stored as its ToString text.
				node.InnerText = obj.ToString();
			}
			return node;
		}

		/// <summary>
		/// Text that is not XML gives null.
		/// </summary>
		public static ListDictionary UnSerialize(string sDict)
		{
			XmlDocument doc = new XmlDocument();
			// With no resolver, LoadXml does not fetch external DTDs or entities.
			doc.XmlResolver = null;
			try
			{
				doc.LoadXml(sDict);
			}
			catch
			{
				return null;
			}
			return FromXML(doc.FirstChild as XmlElement) as ListDictionary;
		}

		private static object FromXML(XmlElement node)
		{
			if (node == null || node.Name != "Value" || !node.HasAttribute("Type"))
				return null;

			object retVal;
			string tString = node.GetAttribute("Type");
			Type t = Type.GetType(tString);
			// A type that is unknown or refused by IsCreatable comes back as the element's text.
			switch (tString)
			{
				case "System.Collections.Specialized.ListDictionary":
					retVal = new ListDictionary();
					break;
				case "System.Collections.Hashtable":
					retVal = new Hashtable();
					break;
				case "System.String":
					retVal = "";
					break;
				default:
					retVal = IsCreatable(t) ? t.Assembly.CreateInstance(tString) : null;
					break;
			}

			if (retVal is IDictionary)
			{
				IDictionary d = (IDictionary)retVal;
				foreach (XmlNode child in node.ChildNodes)
				{
					XmlElement childe = child as XmlElement;
					if (childe != null && childe.Name == "Entry")
					{
						// Entry > Key > Value for the key; the Entry's second child is the value.
						object key = FromXML(childe.FirstChild.FirstChild as XmlElement);
						d[key] = FromXML(childe.ChildNodes[1] as XmlElement);
					}
				}
			}
			else if (retVal is IList)
			{
				IList il = (IList)retVal;
				foreach (XmlNode child in node.ChildNodes)
					il.Add(FromXML(child as XmlElement));
			}
			else if (retVal is int)
				retVal = Convert.ToInt32(node.InnerText);
			else if (retVal is short)
				retVal = Convert.ToInt16(node.InnerText);
			else if (retVal is long)
				retVal = Convert.ToInt64(node.InnerText);
			else if (retVal is double)
				retVal = Convert.ToDouble(node.InnerText);
			else if (retVal is float)
				retVal = Convert.ToSingle(node.InnerText);
			else if (retVal is bool)
				retVal = Convert.ToBoolean(node.InnerText);
			else if (retVal is byte)
				retVal = Convert.ToByte(node.InnerText);
			else if (retVal is char)
				retVal = node.InnerText.Length > 0 ? node.InnerText[0] : '\0';
			else if (retVal is decimal)
				retVal = Convert.ToDecimal(node.InnerText);
			else
				retVal = node.InnerText;

			return retVal;
		}

		/// <summary>
		/// Only primitives, Decimal, and list or dictionary types from the assembly defining
		/// Object pass. No other type named in the XML is ever instantiated here.
		/// </summary>
		private static bool IsCreatable(Type t)
		{
			if (t == null) return false;
			if (t.IsPrimitive || t == typeof(decimal)) return true;
			return t.Assembly == typeof(object).Assembly &&
				(typeof(IList).IsAssignableFrom(t) || typeof(IDictionary).IsAssignableFrom(t));
		}
	}
}
