using System;
using System.IO;

namespace RenmeLix.License
{
	/// <summary>
	/// A license request or answer exchanged with the license server: product code, tool ID,
	/// result code (see ValidationStatus) and the server's message.
	/// </summary>
	public class LicenseMessage : NetMessage
	{
		public const int RequestLicense = 1;
		public const int RequestToolLicense = 2;
		public const int ReleaseLicense = 3;
		public const int LicenseStatus = 4;

		private int _ProductCode;
		private Guid _ToolID;
		private int _Result;
		private string _Text;

		public LicenseMessage(int type, int productCode, Guid toolID, int result, string text)
			: base(type, Pack(productCode, toolID, result, text))
		{
			_ProductCode = productCode;
			_ToolID = toolID;
			_Result = result;
			_Text = text;
		}

		/// <summary>
		/// Reads a license message from a received frame.
		/// </summary>
		public LicenseMessage(NetMessage msg)
			: base(msg.MessageType, msg.MessageData)
		{
			BinaryReader reader = GetReader();
			_ProductCode = reader.ReadInt32();
			_ToolID = new Guid(reader.ReadString());
			_Result = reader.ReadInt32();
			_Text = reader.ReadString();
		}

		public int ProductCode
		{
			get { return _ProductCode; }
		}

		public Guid ToolID
		{
			get { return _ToolID; }
		}

		public int Result
		{
			get { return _Result; }
		}

		public string Text
		{
			get { return _Text; }
		}

		private static byte[] Pack(int productCode, Guid toolID, int result, string text)
		{
			MemoryStream mem = new MemoryStream();
			BinaryWriter writer = new BinaryWriter(mem);
			writer.Write(productCode);
			writer.Write(toolID.ToString("D"));
			writer.Write(result);
			writer.Write(text ?? "");
			writer.Flush();
			return mem.ToArray();
		}
	}
}
