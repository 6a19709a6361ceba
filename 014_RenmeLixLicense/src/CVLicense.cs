/*
 * Wraps one license client chosen from registry settings and exposes it through
 * ICVLicenseProvider. The constructor reads the settings with GetSettings and then builds the
 * matching client in CreateClient. Product and tool requests are dispatched by testing the runtime
 * type of _Client. Disconnect, reconnect and status events from network and floating clients are
 * re-raised as this class's own events. ReloadLicenseSettings re-reads the settings and tears down
 * and rebuilds the client when needed, and Dispose detaches the handlers and disposes the client.
 */
using System;
using RenmeLix.Analysis;
using RenmeLix.Utility;

namespace RenmeLix.License
{
	public class CVLicense : IDisposable, ICVLicenseProvider
	{
		#region Private Members

		/// <summary>
		/// The single active client; its concrete type decides which branch of each request below
		/// runs. It is null if construction failed before assignment, and after Dispose.
		/// </summary>
		private ICVClient _Client;
		/// <summary>
		/// Last settings read from the registry; LicenseType and the file, server, port and ID
		/// properties all read from it.
		/// </summary>
		private LicenseRegistrySettings _regSettings;

		#endregion


		#region License event handling
		
		public event LicenseSettingsLoadedEventHandler LicenseSettingsLoaded;
		/// <summary>
		/// Raised when a network or floating client reports a lost connection, through the handlers
		/// attached in AddClientEventHandlers.
		/// </summary>
		public event LicenseDisconnectedEventHandler LicenseDisconnected;
		public event LicenseReconnectedEventHandler LicenseReconnected;
		public event LicenseStatusReceivedEventHandler LicenseStatusReceived;

		#region Event handlers

		protected virtual void OnLicenseSettingsLoaded(EventArgs e)
		{
			if (null != LicenseSettingsLoaded)
				LicenseSettingsLoaded(this, e);
		}
		
		protected virtual void OnLicenseDisconnected(EventArgs e)
		{
			if (null != LicenseDisconnected)
				LicenseDisconnected(this, e);
		}

		protected virtual void OnLicenseReconnected(EventArgs e)
		{
			if (null != LicenseReconnected)
				LicenseReconnected(this, e);
		}
	
		protected virtual void OnLicenseStatusReceived(CVLicenseStatusEventArgs e)
		{
			if (null != LicenseStatusReceived)
				LicenseStatusReceived(this, e);
		}
		

		#endregion

		#endregion


		/// <summary>
		/// Constructor for new CVLicense class
		/// </summary>
		public CVLicense()
		{
			// Errors from reading settings or creating the client are discarded, so construction
			// never fails; the object may then have no client, and RequestLicense falls back to
			// the invalid _Status.
			try
			{
				// Get settings from the registry
				GetSettings();

				// Create the client
				CreateClient();
			}
			catch (Exception)
			{
			}

		}


		#region License Settings

		/// <summary>
		/// Fallback returned by RequestLicense when there is no client; it is assigned only here.
		/// </summary>
		private ValidationStatus _Status = new ValidationStatus(ecv_LicenseStatusCode.invalid);

		
		/// <summary>
		/// Read the license settings from the registry.
		/// </summary>
		private bool GetSettings()
		{
			bool bSettingsChanged = false;

			try
			{
				LicenseRegistrySettings settings = LicenseRegistry.ReadLicenseSetting();

				// A null read replaces the settings with defaults and reports no change; only
				// settings actually returned by the registry are compared with the previous ones.
				if (settings != null)
				{
					bSettingsChanged = ! settings.Equals(_regSettings);

					_regSettings = settings;
				}
				else
				{
					_regSettings = new LicenseRegistrySettings();
				}

				// An Unknown type is turned into an error here so it reaches the catch below like
				// any read failure.
				if (ecv_LicenseType.Unknown == LicenseType)
				{
					throw new Exception("Unknown license type: ");
				}
			}
			catch (Exception ex)
			{
				// Every failure, including the Unknown-type check, is rethrown as a critical
				// LicenseException carrying the original as inner exception.
				throw new LicenseException("Error reading license information from registry.", ex, ecv_ErrorLevel.Critical);
			}

			return bSettingsChanged;
		}

		/// <summary>
		/// Set the license expiration warning flag in the registry
		/// </summary>
		/// <param name="expiring">Expiration warning or already expired warnig?</param>
		/// <param name="showWarning">Show the warning?</param>
		public void SetWarningFlag(bool expiring, bool showWarning)
		{
			// Registry write errors are ignored, so a caller cannot tell whether the flag was
			// stored.
			try
			{
				if (expiring)
					CVLicenseNotification.SetExpiringWarningFlag(showWarning);
				else
					CVLicenseNotification.SetExpiredWarningFlag(showWarning);
			}
			catch
			{
			}
		}


		/// <summary>
		/// Get the license expiration warning flag from the registry
		/// </summary>
		/// <param name="expiring">Expiration warning or already expired warning?</param>
		/// <returns>True to show notification</returns>
		public bool GetWarningFlag(bool expiring)
		{
			// default to show the warning
			bool showWarning = true;
			// If reading fails, the default of true is kept, so the warning is shown rather than
			// suppressed.
			try
			{
				//read the flag
				showWarning = CVLicenseNotification.GetExpirationWarningFlag(expiring);
			}
			catch
			{
			}
			return showWarning;
		}



		#endregion

		#region ICVLicenseProvider implementation

		public ecv_LicenseType LicenseType
		{
			// Unknown until settings have been read; otherwise the registry's numeric type is cast
			// to the enum.
			get 
			{ 
				if (null == _regSettings)
					return ecv_LicenseType.Unknown;
				else
					return (ecv_LicenseType)_regSettings.Type;
			}
		}

        public ecv_LicenseDuration LicenseDuration
        {
            get
            {
                // License clients report their own duration, a trial is always time limited, and
                // anything else, including no client, is Unknown.
                if (_Client is ICVLicenseClient)
                    return ((ICVLicenseClient)_Client).LicenseDuration;

                if (_Client is ICVTrialLicense)
                    return ecv_LicenseDuration.TimeLimited;

                return ecv_LicenseDuration.Unknown;
            }
        }

		public ICVLicenseStatus RequestLicense(int ProductCode)
		{
			// The result of GetLicense or ValidateTrial is ignored; the status is read back
			// afterwards from _Client.LicenseStatus.
			if (null == _Client)
				return _Status;

			if (_Client  is ICVLicenseClient)
			{
				((ICVLicenseClient)_Client).GetLicense(ProductCode);
			}
			else if (_Client is ICVTrialLicense)
			{
				((ICVTrialLicense)_Client).ValidateTrial();
			}

			return _Client.LicenseStatus;
		}

		public ICVLicenseStatus RequestToolLicense(ICVDecisionTool Tool)
		{
            ICVLicenseStatus status = null;
			string strClsid = Tool.CLSID.ToString("D");

			// Only license clients can license individual tools; a trial client, no client, or a
			// null result all yield missinglicense for the tool's CLSID.
			if (_Client is ICVLicenseClient)
			{
				status = ((ICVLicenseClient)_Client).GetLicense(Tool);
			}

            // Default to missing license status
            if (null == status)
            {
                status = new ValidationStatus(Tool.CLSID, ecv_LicenseStatusCode.missinglicense);
            }

			return status;
		}

		public ICVLicenseStatus RestoreLicense(int ProductCode)
		{
			// The cast assumes CreateClient built a NetworkLicenseClient for this type; the
			// request is made directly with false as its second argument, while other types repeat
			// a normal request.
			if (ecv_LicenseType.NetworkClient == LicenseType)
			{
				return ((NetworkLicenseClient)_Client).RequestLicense(ProductCode, false);
			}
			else
			{
				return RequestLicense(ProductCode);
			}
		}

		public ICVLicenseStatus ActivateTool(ICVAnalysis Analysis, ICVDecisionTool Tool)
		{
			ICVLicenseStatus status = null;

			// Tools that need no license are started directly: a failed start gives
			// missingextension, and a successful start gives valid.
			if (!(Tool.RequiresLicense))
			{
				if (!(Tool.Start(Analysis, 0)))
				{
					status = new ValidationStatus(Tool.CLSID, ecv_LicenseStatusCode.missingextension);
				}
				else
				{
					status = new ValidationStatus(Tool.CLSID, ecv_LicenseStatusCode.valid);
				}
			}
			else
			{
				// Only these four types activate licensed tools; for a trial or any other type,
				// status stays null and null is returned.
				if ((LicenseType == ecv_LicenseType.NetworkClient) || (LicenseType == ecv_LicenseType.SingleSeat) || (LicenseType == ecv_LicenseType.FloatingClient) || (LicenseType == ecv_LicenseType.Volume))
				{
					ICVLicenseClient license = _Client as ICVLicenseClient;

					if (null == license)
					{
                        // The type expects a license client but none exists, so the tool is marked
                        // missinglicense and still started with false.
                        status = new ValidationStatus(Tool.CLSID, ecv_LicenseStatusCode.missinglicense);

						Tool.Start(Analysis, false);
					}
					else
						status = license.ActivateTool(Analysis, Tool);
				}
			}

			return status;
			
		}

		public void ReleaseLicense(int ProductCode)
		{
			// Only license clients hold product licenses to release; for any other client this
			// does nothing.
			if ((null != _Client) && (_Client is ICVLicenseClient))
			{
				((ICVLicenseClient)_Client).ReleaseLicense(ProductCode);
			}
		}

		public void ReleaseToolLicense(ICVDecisionTool Tool)
		{
		}

		private void AddClientEventHandlers()
		{
			// The casts follow LicenseType rather than the runtime type, so this must run only
			// after CreateClient has assigned the matching client.
			if (LicenseType == ecv_LicenseType.NetworkClient)
			{
				NetworkLicenseClient nlClient = (NetworkLicenseClient)_Client;

				nlClient.Disconnected += new NetworkLicenseClient.DisconnectedEventHandler(NetworkClient_ClientDisconnected);
				nlClient.Reconnected += new NetworkLicenseClient.ReconnectedEventHandler(NetworkClient_ClientReconnected);
                nlClient.LicenseStatusReceived += new NetworkLicenseClient.StatusReceivedEventHandler(NetworkClient_LicenseStatusReceived);

			}
			else if (LicenseType == ecv_LicenseType.FloatingClient)
			{
				FloatingLicenseClient nlClient = (FloatingLicenseClient)_Client;

				nlClient.Disconnected +=  new FloatingLicenseClient.FloatingLicenseEventHandler(floatClient_Disconnected);
			}
		}

		private void RemoveClientEventHandlers()
		{
			try
			{
				// Unlike adding, removal tests the runtime type and ignores any exception, so
				// teardown can continue.
				if (_Client is NetworkLicenseClient)
				{
					NetworkLicenseClient nlClient = (NetworkLicenseClient)_Client;

					nlClient.Disconnected -= new NetworkLicenseClient.DisconnectedEventHandler(NetworkClient_ClientDisconnected);
					nlClient.Reconnected -= new NetworkLicenseClient.ReconnectedEventHandler(NetworkClient_ClientReconnected);
                    nlClient.LicenseStatusReceived -= new NetworkLicenseClient.StatusReceivedEventHandler(NetworkClient_LicenseStatusReceived);
				}
				else if (_Client is FloatingLicenseClient)
				{
					FloatingLicenseClient floatClient = (FloatingLicenseClient) _Client;

					floatClient.Disconnected -= new FloatingLicenseClient.FloatingLicenseEventHandler(floatClient_Disconnected);
				}
			}
			catch(Exception)
			{
			}
		}

		
		/// <summary>
		/// Factory method to instantiate the appropriate license client based on the license type.
		/// </summary>
		private void CreateClient()
		{
			// Each supported type assigns one client, and network and floating clients also get
			// handlers. For example, NetworkClient builds a client from ServerName and ServerPort,
			// connects it, and then attaches its three handlers.
			if (ecv_LicenseType.NetworkClient == LicenseType)
			{
				_Client = CreateNetworkClient(_regSettings.ServerName, _regSettings.ServerPort);
				AddClientEventHandlers();      
			}
			else if (ecv_LicenseType.SingleSeat == LicenseType)
			{
				_Client = CreateFixedClient(_regSettings.File); 
			}
            else if (ecv_LicenseType.Trial == LicenseType)
            {
                _Client = CreateTrialClient();
            }
			else if (ecv_LicenseType.FloatingClient == LicenseType)
			{
				_Client = new FloatingLicenseClient(_regSettings.LicenseID, _regSettings.Password);
				AddClientEventHandlers();
			}
			else if (ecv_LicenseType.Volume == LicenseType)
			{
				_Client = CreateVolumeClient(_regSettings.File); 
			}
			else
			{
				throw new LicenseException("LicenseType is not valid.", ecv_ErrorLevel.Critical);
			}
		}

		private void floatClient_Disconnected(object sender, string errorMsg)
		{
			// The floating client's message is logged, and subscribers then receive null instead
			// of EventArgs.
			LogFile.LogError("License polling failed; disconnected from floating license server: " + errorMsg);
			OnLicenseDisconnected(null);
		}

		private void NetworkClient_ClientDisconnected(object sender, System.EventArgs e)
		{
			OnLicenseDisconnected(e);
		}
		
		private void NetworkClient_ClientReconnected(object sender, System.EventArgs e)
		{
			OnLicenseReconnected(e);
		}

		private void NetworkClient_LicenseStatusReceived(object sender, CVLicenseStatusEventArgs e)
		{
			OnLicenseStatusReceived(e);
		}

		private ICVLicenseClient CreateNetworkClient(string sServer, int iPort)
		{
			NetworkLicenseClient client = new NetworkLicenseClient();
			// Connecting before the client is returned means a connection failure surfaces from
			// CreateClient before _Client is assigned.
			client.Connect(sServer, iPort);
			return client;
		}

		private ICVLicenseClient CreateFixedClient(string sFileName)
		{
			return new FixedLicenseClient(sFileName);
		}

		private ICVLicenseClient CreateVolumeClient(string sFileName)
		{
			return new VolumeLicenseClient(sFileName);
		}

		private ICVTrialLicense CreateTrialClient()
		{
			return new TrialLicenseClient();
		}

		public void Dispose()
		{
			if (_Client != null)
			{
				// Handlers are removed before disposal; clearing _Client then makes any later call
				// do nothing.
				RemoveClientEventHandlers();
				_Client.Dispose();
				_Client = null;
			}
		}

		~CVLicense()
		{
		}
		#endregion

		public string LicenseFile
		{
			get { return _regSettings.File; }
		}

		public int LicenseID
		{
			get 
			{
				// Fixed clients supply their own ID and floating licenses use the registry value;
				// every other case returns 0.
				if (_Client is FixedLicenseClient)
				{
					return ((FixedLicenseClient)_Client).LicenseID;
				}
				if (LicenseType == ecv_LicenseType.FloatingClient)
				{
                    return _regSettings.LicenseID;
				}
				return 0;
			}
		}	

		public string LicenseServer
		{
			get { return _regSettings.ServerName; }
		}
	
		public int ServerPort
		{
			get { return _regSettings.ServerPort; }
		}

		public ICVLicenseStatus LicenseStatus
		{
			get
			{
				// Without a client this returns null, whereas RequestLicense returns the invalid
				// fallback status.
				if (null == _Client)
					return null;
				else
					return _Client.LicenseStatus;
			}
		}

		/// <summary>
		/// Reload license settings and optionally refresh the client.
		/// </summary>
		/// <param name="refresh">Refresh client</param>
		/// <returns>True if a new client was created</returns>
        public bool ReloadLicenseSettings(bool refresh)
		{
			// Only set when a client is created, so the result stays false when the settings
			// changed but no client was rebuilt.
			bool bSettingsChanged = false;

			// Read settings from registry
			bool settings = GetSettings();

			// Check for valid license
			if (LicenseType != ecv_LicenseType.NetworkClient && 
                LicenseType != ecv_LicenseType.FloatingClient)
			{
				// Always reload trial, fixed or volume license
				settings = true;
			}
			else if (_Client != null)
			{
				// Network and floating clients are rebuilt only when the settings changed, refresh
				// was requested, or the current status is missing or invalid.
				if (_Client.LicenseStatus == null || !_Client.LicenseStatus.IsValid)
				{
					// Force new client if backup license is not valid
					settings = true;
				}
			}

			// Refresh the client
			if (refresh | settings)
			{
				try
				{
					// Teardown order: release all products with 0, detach handlers, disconnect a
					// network client, then dispose it.
					if (_Client != null)
					{
						if (_Client is ICVLicenseClient)
						{
							((ICVLicenseClient) _Client).ReleaseLicense(0);
						}

						RemoveClientEventHandlers();

						if (_Client is NetworkLicenseClient)
						{
							((NetworkLicenseClient) _Client).Disconnect();
						}

						_Client.Dispose();
						_Client = null;
					}
				}
				catch (Exception)
				{
					// Any teardown error still drops the client, so a new one is created below.
					_Client = null;
				}
			}

			// Create the license server
			if (null == _Client)
			{
				// Reached both after teardown and when no client existed before; CreateClient may
				// throw a critical LicenseException, in which case the event is not raised.
				CreateClient();
				OnLicenseSettingsLoaded(System.EventArgs.Empty);
                bSettingsChanged = true;
			}

            return bSettingsChanged;
		}
	}
}
