/*
 * Saves the registry's licence settings when it is created, starts a RefusingLicenseServer, and
 * puts both back on Dispose. Use overwrites the settings between those two points. Test
 * parallelization is turned off for the assembly because every scope shares the same machine
 * registry key. RecordingTool keeps a record of which Start overload was called, and with what
 * argument.
 */
using System;
using System.Collections;
using Microsoft.Win32;
using LicenseServer;
using RenmeLix.Analysis;
using RenmeLix.License;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace RenmeLix.License.Tests
{
	/// <summary>
	/// Keeps the licence settings of the registry (Mono's registry) as they were, and runs the
	/// licence server stand-in on a free port of this machine.
	/// </summary>
	internal sealed class LicenseTestScope : IDisposable
	{
		/// <summary>
		/// The field initializer runs before the constructor, so the settings are captured before
		/// any Use changes them. Null means there were none, and Dispose then deletes the key.
		/// </summary>
		private readonly LicenseRegistrySettings _Saved = LicenseRegistry.ReadLicenseSetting();
		public readonly RefusingLicenseServer Server = new RefusingLicenseServer();

		public LicenseTestScope()
		{
			Server.StartLisen(0);
		}

		/// <summary>
		/// Writes licence settings pointing at this machine.
		/// </summary>
		public void Use(ecv_LicType type, int port, string file = "")
		{
			LicenseRegistrySettings settings = new LicenseRegistrySettings();
			settings.Type = type;
			settings.ServerName = "localhost";
			settings.ServerPort = port;
			settings.File = file;
			LicenseRegistry.SaveLicenseSetting(settings);
		}

		public void Dispose()
		{
			Server.Shutdown();
			if (_Saved == null)
				Registry.LocalMachine.DeleteSubKeyTree(LicenseRegistry.LicenseKey, false);
			else
				LicenseRegistry.SaveLicenseSetting(_Saved);
		}

		/// <summary>
		/// Loads the licence library's resource string of that name, so tests can compare messages
		/// without repeating their text.
		/// </summary>
		public static string S(string name)
		{
			return LicenseUtilities.LoadString(name);
		}
	}

	/// <summary>
	/// A decision tool that records how it was started.
	/// </summary>
	internal class RecordingTool : ICVDecisionTool
	{
		/// <summary>
		/// Nullable so that null means Start(ICVAnalysis, bool) was never called, which the trial
		/// case in the tests checks.
		/// </summary>
		public bool? StartedWithLicense;
		public bool StartedOldWay;
		private readonly bool _RequiresLicense;
		private readonly Guid _Clsid = Guid.NewGuid();

		public RecordingTool(bool requiresLicense)
		{
			_RequiresLicense = requiresLicense;
		}

		public string Name { get { return "Recording tool"; } }
		public Guid CLSID { get { return _Clsid; } }
		public ecv_DecisionToolStatus Status { get { return default(ecv_DecisionToolStatus); } }
		public bool Load(IDictionary settings) { return true; }
		public void Save(IDictionary settings) { }
		/// <summary>
		/// This overload records a start through the long-argument path, which is what a tool that
		/// needs no licence receives.
		/// </summary>
		public bool Start(ICVAnalysis analysis, long SecretNumber) { StartedOldWay = true; return true; }
		public bool Start(ICVAnalysis analysis, bool moduleEnabled) { StartedWithLicense = moduleEnabled; return true; }
		public void Shutdown() { }
		public string CommandID { get { return ""; } }
		public string CommandCategory { get { return ""; } }
		public bool RequiresLicense { get { return _RequiresLicense; } }
		public int LicenseModule { get { return 1; } }
		public bool VerifySecretNumber(long iSecret) { return false; }
		public bool LoadFromTemplate(ICVAnalysis templateAnalysis) { return true; }
	}
}
