using System;
using System.Net.Sockets;
using System.Threading;
using RenmeLix.Analysis;
using RenmeLix.Utility;
using COMExtensions;

namespace RenmeLix.License
{
	/// <summary>
	/// CVNetworkLicense asks the license server named in the license settings for product and
	/// tool licenses over TCP (CVTCPClient frames carrying LicenseMessage). A dropped connection
	/// raises Disconnected, and Reconnected once it is made again.
	/// </summary>
	public class NetworkLicenseClient : ICVLicenseClient
	{
		public delegate void DisconnectedEventHandler(object sender, EventArgs e);
		public delegate void ReconnectedEventHandler(object sender, EventArgs e);
		public delegate void StatusReceivedEventHandler(object sender, CVLicenseStatusEventArgs e);

		public event DisconnectedEventHandler Disconnected;
		public event ReconnectedEventHandler Reconnected;
		public event StatusReceivedEventHandler LicenseStatusReceived;

		/// <summary>
		/// How long to wait for the server's answer, in milliseconds.
		/// </summary>
		private const int ANSWER_TIMEOUT = 5000;

		private ICVTCPClient _Connection;
		private ValidationStatus _status = new ValidationStatus(ecv_LicenseStatusCode.invalid);

		protected virtual void OnDisconnected(EventArgs e)
		{
			if (null != Disconnected)
				Disconnected(this, e);
		}

		protected virtual void OnReconnected(EventArgs e)
		{
			if (null != Reconnected)
				Reconnected(this, e);
		}

		protected virtual void OnLicenseStatusReceived(CVLicenseStatusEventArgs e)
		{
			if (null != LicenseStatusReceived)
				LicenseStatusReceived(this, e);
		}

		/// <summary>
		/// Connects to the license server.
		/// </summary>
		/// <exception cref="LicenseException">No server name, or the server cannot be reached</exception>
		public void Connect(string sServer, int iPort)
		{
			if (String.IsNullOrEmpty(sServer))
				throw new LicenseException(LicenseUtilities.LoadString("err_lic_server_not_found"), ecv_ErrorLevel.Warning);

			Socket socket = new Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp);
			try
			{
				socket.Connect(sServer, iPort);
			}
			catch (Exception ex)
			{
				socket.Close();
				throw new LicenseException(LicenseUtilities.LoadString("err_lic_server_not_found"), ex, ecv_ErrorLevel.Warning);
			}

			_Connection = new CVTCPClient(socket);
		}

		public void Disconnect()
		{
			if (_Connection != null)
				_Connection.Disconnect();
		}

		/// <summary>
		/// Requests a product license.
		/// </summary>
		/// <param name="ProductCode">Product code</param>
		/// <param name="bNotify">Raise LicenseStatusReceived with the answer</param>
		public ICVLicenseStatus RequestLicense(int ProductCode, bool bNotify)
		{
			LicenseMessage answer = Ask(new LicenseMessage(LicenseMessage.RequestLicense, ProductCode, Guid.Empty, 0, ""));

			if (answer == null)
				_status = new ValidationStatus(ProductCode, (int)ecv_LicenseResult.ERR_LICENSE_SERVER_NOT_FOUND);
			else
				_status = new ValidationStatus(ProductCode, answer.Result, answer.Text);

			if (bNotify)
				OnLicenseStatusReceived(new CVLicenseStatusEventArgs(_status));

			return _status;
		}

		/// <summary>
		/// Sends a message and waits for the server's answer. A connection found dropped raises
		/// Disconnected and is made again (Reconnected).
		/// </summary>
		/// <returns>The answer, or null when the server cannot be reached</returns>
		private LicenseMessage Ask(LicenseMessage msg)
		{
			if (_Connection == null)
				return null;

			if (!_Connection.CheckConnection())
			{
				_Connection.Disconnect();
				OnDisconnected(EventArgs.Empty);

				if (!_Connection.Reconnect())
					return null;

				OnReconnected(EventArgs.Empty);
			}

			_Connection.Send(msg);

			DateTime timeout = DateTime.Now.AddMilliseconds(ANSWER_TIMEOUT);
			while (DateTime.Now < timeout)
			{
				NetMessage answer = _Connection.ReceiveMessage();

				if (answer != null && answer.MessageType == LicenseMessage.LicenseStatus)
					return new LicenseMessage(answer);

				if (answer == null && !_Connection.CheckConnection())
				{
					OnDisconnected(EventArgs.Empty);
					return null;
				}

				Thread.Sleep(20);
			}

			return null;
		}

		#region ICVLicenseClient Members

		public ICVLicenseStatus LicenseStatus
		{
			get { return _status; }
		}

		public ecv_LicenseDuration LicenseDuration
		{
			get { return ecv_LicenseDuration.Unknown; }
		}

		public ICVLicenseStatus GetLicense(int ProductCode)
		{
			return RequestLicense(ProductCode, true);
		}

		public ICVLicenseStatus GetLicense(ICVDecisionTool Tool)
		{
			LicenseMessage answer = Ask(new LicenseMessage(LicenseMessage.RequestToolLicense, Tool.LicenseModule, Tool.CLSID, 0, ""));

			if (answer == null)
				return new ValidationStatus(Tool.CLSID, (int)ecv_LicenseResult.ERR_LICENSE_SERVER_NOT_FOUND);

			return new ValidationStatus(Tool.CLSID, answer.Result);
		}

		/// <summary>
		/// Starts the tool, in reduced mode when the server grants no license for it.
		/// </summary>
		public ICVLicenseStatus ActivateTool(ICVAnalysis Analysis, ICVDecisionTool Tool)
		{
			ICVLicenseStatus status = GetLicense(Tool);
			Tool.Start(Analysis, status.IsValid);
			return status;
		}

		public void ReleaseLicense(int ProductCode)
		{
			if (_Connection != null && _Connection.CheckConnection())
				_Connection.Send(new LicenseMessage(LicenseMessage.ReleaseLicense, ProductCode, Guid.Empty, 0, ""));
		}

		public void Dispose()
		{
			if (_Connection != null)
			{
				((IDisposable)_Connection).Dispose();
				_Connection = null;
			}
		}

		#endregion
	}
}
