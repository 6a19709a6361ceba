/*
 * Checks CVLicense against the licence settings that LicenseTestScope writes to the registry,
 * which point at a RefusingLicenseServer listening on this machine. Each test opens a scope, calls
 * Use to write the licence type and port, and only then builds a CVLicense, because a later
 * registry change only reaches an existing licence through ReloadLicenseSettings. The tests cover
 * a refused network request, tool licences, which Start overload ActivateTool calls, reloading
 * settings, losing the server, and file-based licence types. Disposing the scope stops its server
 * and restores the registry.
 */
using System;
using System.IO;
using RenmeLix.Analysis;
using RenmeLix.License;
using Xunit;

namespace RenmeLix.License.Tests
{
	/// <summary>
	/// CVLicense as the extension uses it, with the licence settings pointed at the licence
	/// server stand-in on this machine.
	/// </summary>
	public class CVLicenseTests
	{
		[Fact]
		public void RequestLicense_NetworkLicense_IsRefusedByServer()
		{
			using (LicenseTestScope scope = new LicenseTestScope())
			{
				scope.Use(ecv_LicType.Network, scope.Server.Port);
				using (CVLicense license = new CVLicense())
				{
					ICVLicenseStatus received = null;
					license.LicenseStatusReceived += delegate(object sender, CVLicenseStatusEventArgs e) { received = e.Status; };

					// The status event is raised during this call, so the handler has already
					// stored received by the time the asserts compare it by reference with the
					// returned status.
					ICVLicenseStatus status = license.RequestLicense(0);

					Assert.Equal(ecv_LicenseType.NetworkClient, license.LicenseType);
					Assert.Equal("localhost", license.LicenseServer);
					Assert.Equal(scope.Server.Port, license.ServerPort);
					Assert.False(status.IsValid);
					Assert.Equal((int)ecv_LicenseResult.ERR_LICENSE_SERVER_REFUSED_CONNECTION, status.ResultCode);
					Assert.Equal(LicenseTestScope.S("err_lic_server_refused"), status.Message);
					Assert.Same(status, received);
					Assert.Same(status, license.LicenseStatus);
				}
			}
		}

		[Fact]
		public void RequestToolLicense_RefusedByServer_OrMissingWithoutClient()
		{
			using (LicenseTestScope scope = new LicenseTestScope())
			{
				// CLSID is a new Guid for each RecordingTool, so matching ToolID proves that the
				// status belongs to this tool.
				RecordingTool tool = new RecordingTool(true);

				scope.Use(ecv_LicType.Network, scope.Server.Port);
				using (CVLicense license = new CVLicense())
				{
					ICVLicenseStatus status = license.RequestToolLicense(tool);
					Assert.False(status.IsValid);
					Assert.Equal(tool.CLSID, status.ToolID);
					Assert.Equal((int)ecv_LicenseResult.ERR_LICENSE_SERVER_REFUSED_CONNECTION, status.ResultCode);
				}

				// a trial client licenses no tools
				scope.Use(ecv_LicType.Trial, 0);
				using (CVLicense license = new CVLicense())
				{
					ICVLicenseStatus status = license.RequestToolLicense(tool);
					Assert.False(status.IsValid);
					Assert.Equal(ecv_LicenseStatusCode.missinglicense, status.ResultCode);
					Assert.Equal(LicenseTestScope.S("err_tool_no_license"), status.Message);
				}
			}
		}

		[Fact]
		public void ActivateTool_StartsFreeTool_AndLicensedToolInReducedMode()
		{
			using (LicenseTestScope scope = new LicenseTestScope())
			{
				scope.Use(ecv_LicType.Network, scope.Server.Port);
				using (CVLicense license = new CVLicense())
				{
					RecordingTool free = new RecordingTool(false);
					// A tool that does not require a licence is expected to be started through the
					// Start(ICVAnalysis, long) overload, recorded in StartedOldWay, even with a
					// null analysis.
					ICVLicenseStatus status = license.ActivateTool(null, free);
					Assert.True(free.StartedOldWay);
					Assert.True(status.IsValid);

					RecordingTool licensed = new RecordingTool(true);
					status = license.ActivateTool(null, licensed);
					// Reading Value throws if StartedWithLicense is still null, so this assert
					// also proves that Start(ICVAnalysis, bool) ran, with false because the server
					// refuses.
					Assert.False(licensed.StartedWithLicense.Value);
					Assert.False(status.IsValid);
					Assert.Equal(licensed.CLSID, status.ToolID);
				}

				// no server answers: no client, the tool still starts reduced and misses its licence
				scope.Server.Shutdown();
				using (CVLicense license = new CVLicense())
				{
					RecordingTool licensed = new RecordingTool(true);
					// With the server shut down, this licence never gets a client status, yet the
					// tool is still started with false and the status reports missinglicense.
					ICVLicenseStatus status = license.ActivateTool(null, licensed);
					Assert.Null(license.LicenseStatus);
					Assert.False(licensed.StartedWithLicense.Value);
					Assert.Equal(ecv_LicenseStatusCode.missinglicense, status.ResultCode);
				}

				// a trial licence does not start licensed tools
				scope.Use(ecv_LicType.Trial, 0);
				using (CVLicense license = new CVLicense())
				{
					RecordingTool licensed = new RecordingTool(true);
					Assert.Null(license.ActivateTool(null, licensed));
					// Still null means Start(ICVAnalysis, bool) was never called.
					Assert.Null(licensed.StartedWithLicense);
				}
			}
		}

		[Fact]
		public void ReloadLicenseSettings_FollowsRegistry_AndRaisesSettingsLoaded()
		{
			// Both scopes are built before any Use, so each one saves the original settings and
			// either Dispose restores them. The second scope's server gives a second port to
			// switch to.
			using (LicenseTestScope scope = new LicenseTestScope())
			using (LicenseTestScope other = new LicenseTestScope())
			{
				scope.Use(ecv_LicType.Network, scope.Server.Port);
				using (CVLicense license = new CVLicense())
				{
					int loaded = 0;
					license.LicenseSettingsLoaded += delegate { loaded++; };

					// This rewrites the registry under a licence that already exists, and only the
					// ReloadLicenseSettings call below picks up the change.
					other.Use(ecv_LicType.Network, other.Server.Port);
					bool denied = false;
					other.Server.LicenseDenied += delegate { denied = true; };

					Assert.True(license.ReloadLicenseSettings(false));
					Assert.Equal(1, loaded);
					Assert.Equal(other.Server.Port, license.ServerPort);
					Assert.False(license.RequestLicense(0).IsValid);
					Assert.True(denied);

					// an unknown licence type is reported, not swallowed as in the constructor
					other.Use(ecv_LicType.Unknown, 0);
					Assert.Throws<LicenseException>(() => license.ReloadLicenseSettings(true));
				}
			}
		}

		[Fact]
		public void LicenseDisconnected_IsRaisedWhenServerGoesAway()
		{
			using (LicenseTestScope scope = new LicenseTestScope())
			{
				scope.Use(ecv_LicType.Network, scope.Server.Port);
				using (CVLicense license = new CVLicense())
				{
					bool disconnected = false;
					license.LicenseDisconnected += delegate { disconnected = true; };
					// The first request reaches the running server and is refused, so the request
					// after Shutdown is the one that finds the server gone.
					Assert.Equal((int)ecv_LicenseResult.ERR_LICENSE_SERVER_REFUSED_CONNECTION, license.RequestLicense(0).ResultCode);

					scope.Server.Shutdown();
					ICVLicenseStatus status = license.RequestLicense(0);

					Assert.True(disconnected);
					Assert.False(status.IsValid);
					Assert.Equal((int)ecv_LicenseResult.ERR_LICENSE_SERVER_NOT_FOUND, status.ResultCode);
				}
			}
		}

		[Fact]
		public void LicenseFiles_WithoutLicenseLibrary_AreNotValid()
		{
			// A unique folder for each run, deleted in finally even when an assert fails. The
			// licence file path inside it is never created.
			string dir = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString());
			Directory.CreateDirectory(dir);
			try
			{
				using (LicenseTestScope scope = new LicenseTestScope())
				{
					// Each of these types reads a licence file rather than a server, so port 0 is
					// passed.
					foreach (ecv_LicType type in new[] { ecv_LicType.Fixed, ecv_LicType.Volume, ecv_LicType.Trial })
					{
						scope.Use(type, 0, Path.Combine(dir, "RenmeLix.lic"));
						using (CVLicense license = new CVLicense())
						{
							ICVLicenseStatus status = license.RequestLicense(0);
							Assert.False(status.IsValid);
							Assert.Contains("KeyLib32", status.Message, StringComparison.OrdinalIgnoreCase);
						}
					}
				}
			}
			finally
			{
				Directory.Delete(dir, true);
			}
		}
	}
}
