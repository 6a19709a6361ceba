using System;
using System.Text;
using ESRI.ArcGIS.esriSystem;

namespace RenmeLix.SymbolSaver
{
	/// <summary>
	/// Copies of ArcObjects and their persisted form as text: an object is saved through its
	/// IPersistStream inside a property set (under "object", as ArcHelper.SerializeLayer saves a
	/// layer), so reading the text back creates the object of the same class.
	/// </summary>
	internal class Util
	{
		private const string OBJECT_KEY = "object";

		/// <summary>
		/// A copy of the object (ObjectCopy), or null for null.
		/// </summary>
		public static object CopyObject(object value)
		{
			if (value == null)
				return null;
			IObjectCopy copier = new ObjectCopyClass();
			return copier.Copy(value);
		}

		public static string SaveToHex(IPersistStream value)
		{
			IMemoryBlobStream stream = new MemoryBlobStreamClass();
			IPropertySet props = new PropertySetClass();
			props.SetProperty(OBJECT_KEY, value);
			((IPersistStream)props).Save(stream, 0);
			object bytes;
			((IMemoryBlobStreamVariant)stream).ExportToVariant(out bytes);
			return ToHex((byte[])bytes);
		}

		/// <summary>
		/// The object SaveToHex saved in the text.
		/// </summary>
		public static object LoadFromHex(string hex)
		{
			IMemoryBlobStream stream = new MemoryBlobStreamClass();
			((IMemoryBlobStreamVariant)stream).ImportFromVariant(FromHex(hex));
			IPropertySet props = new PropertySetClass();
			((IPersistStream)props).Load(stream);
			return props.GetProperty(OBJECT_KEY);
		}

		/// <summary>
		/// Two lower-case hex digits per byte: { 0x0A, 0xFF } gives "0aff".
		/// </summary>
		public static string ToHex(byte[] value)
		{
			StringBuilder hex = new StringBuilder(value.Length * 2);
			foreach (byte b in value)
				hex.Append(b.ToString("x2"));
			return hex.ToString();
		}

		public static byte[] FromHex(string hex)
		{
			byte[] bytes = new byte[hex.Length / 2];
			for (int i = 0; i < bytes.Length; i++)
				bytes[i] = Convert.ToByte(hex.Substring(i * 2, 2), 16);
			return bytes;
		}
	}
}
