// Stand-in for the RenmeLix network licence server (not part of this project). It listens on a
// TCP port, speaks the frames of RenmeLix.License.CVTCPClient (LicenseMessage) and refuses every
// licence request with "server refused" (108). It grants nothing.
using System;
using System.Collections.Generic;
using System.Net;
using System.Net.Sockets;
using System.Threading;
using RenmeLix.Analysis;
using RenmeLix.License;

namespace LicenseServer
{
	public class RefusingLicenseServer : ICVLicenseServer
	{
		/// <summary>
		/// The answer to every request: the server refused the connection from this computer.
		/// </summary>
		public const int REFUSED = (int)ecv_LicenseResult.ERR_LICENSE_SERVER_REFUSED_CONNECTION;

		public event LicenseReleasedEventHandler LicenseReleased;
		public event LicenseDeniedEventHandler LicenseDenied;
		public event ClientDisconnectedEventHandler ClientDisconnected;
		public event LicenseGrantedEventHandler LicenseGranted;
		public event MessageReceivedEventHandler MessageReceived;
		public event ClientConnectedEventHandler ClientConnected;
		public event LicenseFileChangedEventHandler LicenseFileChanged;

		private TcpListener _Listener;
		private Thread _Thread;
		private volatile bool _Running;
		private readonly List<CVTCPClient> _Clients = new List<CVTCPClient>();

		/// <summary>
		/// The port listened on (the one given, or the one chosen for port 0).
		/// </summary>
		public int Port
		{
			get { return ((IPEndPoint)_Listener.LocalEndpoint).Port; }
		}

		public void StartLisen(int Port)
		{
			_Listener = new TcpListener(IPAddress.Any, Port);
			_Listener.Start();
			_Running = true;
			_Thread = new Thread(Serve);
			_Thread.IsBackground = true;
			_Thread.Start();
		}

		public void StopListen()
		{
			if (_Listener != null)
				_Listener.Stop();
		}

		public void Shutdown()
		{
			_Running = false;
			StopListen();
			if (_Thread != null)
				_Thread.Join(2000);
			lock (_Clients)
			{
				foreach (CVTCPClient client in _Clients)
					client.Disconnect();
				_Clients.Clear();
			}
		}

		private void Serve()
		{
			while (_Running)
			{
				try
				{
					while (_Listener.Pending())
					{
						CVTCPClient client = new CVTCPClient(_Listener.AcceptSocket());
						lock (_Clients)
							_Clients.Add(client);
						if (ClientConnected != null)
							ClientConnected(this, new CVClientEventArgs(client.RemoteHostName));
					}
				}
				catch (Exception)
				{
					// listener stopped
				}

				lock (_Clients)
				{
					foreach (CVTCPClient client in _Clients.ToArray())
					{
						NetMessage msg = client.ReceiveMessage();
						if (msg != null)
							Answer(client, msg);
						else if (!client.CheckConnection())
						{
							_Clients.Remove(client);
							if (ClientDisconnected != null)
								ClientDisconnected(this, new CVClientEventArgs(client.RemoteHostName));
						}
					}
				}
				Thread.Sleep(20);
			}
		}

		private void Answer(CVTCPClient client, NetMessage msg)
		{
			if (MessageReceived != null)
				MessageReceived(this, new CVMessageReceivedEventArgs(client.RemoteHostName, msg));

			if (msg.MessageType == LicenseMessage.RequestLicense || msg.MessageType == LicenseMessage.RequestToolLicense)
			{
				LicenseMessage request = new LicenseMessage(msg);
				// (the refusal is announced before it is sent: a client that has its answer finds it announced)
				if (LicenseDenied != null)
					LicenseDenied(this, new CVLicenseEventArgs(client.RemoteHostName, new ValidationStatus(request.ProductCode, request.ToolID, REFUSED)));
				client.Send(new LicenseMessage(LicenseMessage.LicenseStatus, request.ProductCode, request.ToolID, REFUSED, ""));
			}
			else if (msg.MessageType == LicenseMessage.ReleaseLicense && LicenseReleased != null)
			{
				LicenseMessage request = new LicenseMessage(msg);
				LicenseReleased(this, new CVLicenseEventArgs(client.RemoteHostName, new ValidationStatus(request.ProductCode)));
			}
		}

		/// <summary>
		/// LicenseServer.exe [port]: without a port, the port of the licence settings in the registry.
		/// </summary>
		public static void Main(string[] args)
		{
			int nPort = 0;
			if (args.Length > 0)
				nPort = Int32.Parse(args[0]);
			else
			{
				LicenseRegistrySettings settings = LicenseRegistry.ReadLicenseSetting();
				if (settings != null)
					nPort = settings.ServerPort;
			}

			RefusingLicenseServer server = new RefusingLicenseServer();
			server.ClientConnected += delegate(object sender, CVClientEventArgs e) { Console.WriteLine("connected: " + e.Client); };
			server.LicenseDenied += delegate(object sender, CVLicenseEventArgs e) { Console.WriteLine("refused: " + e.Client + " product " + e.Status.ProductCode + " tool " + e.Status.ToolID); };
			server.ClientDisconnected += delegate(object sender, CVClientEventArgs e) { Console.WriteLine("disconnected: " + e.Client); };
			server.StartLisen(nPort);
			Console.WriteLine("Licence server stand-in listening on port " + server.Port + " (refuses every request). Press Enter to stop.");
			if (Console.ReadLine() == null)
				Thread.Sleep(Timeout.Infinite);
			server.Shutdown();
		}
	}
}
