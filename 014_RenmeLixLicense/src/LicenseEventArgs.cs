using System;
using RenmeLix.Analysis;

namespace RenmeLix.License
{
	/// <summary>
	/// A license granted, denied or released by a license server.
	/// </summary>
	public class CVLicenseEventArgs : EventArgs
	{
		private string _Client;
		private ICVLicenseStatus _Status;

		public CVLicenseEventArgs(string client, ICVLicenseStatus status)
		{
			_Client = client;
			_Status = status;
		}

		public string Client
		{
			get { return _Client; }
		}

		public ICVLicenseStatus Status
		{
			get { return _Status; }
		}
	}

	/// <summary>
	/// A client connected to or disconnected from a license server.
	/// </summary>
	public class CVClientEventArgs : EventArgs
	{
		private string _Client;

		public CVClientEventArgs(string client)
		{
			_Client = client;
		}

		public string Client
		{
			get { return _Client; }
		}
	}

	/// <summary>
	/// The license file of a license server changed.
	/// </summary>
	public class CVLicenseFileEventArgs : EventArgs
	{
	}

	/// <summary>
	/// A message a license server received from a client.
	/// </summary>
	public class CVMessageReceivedEventArgs : EventArgs
	{
		private string _Client;
		private NetMessage _Message;

		public CVMessageReceivedEventArgs(string client, NetMessage message)
		{
			_Client = client;
			_Message = message;
		}

		public string Client
		{
			get { return _Client; }
		}

		public NetMessage Message
		{
			get { return _Message; }
		}
	}
}
