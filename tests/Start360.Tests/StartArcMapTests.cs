using System;
using System.Collections.Generic;
using System.IO;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using Microsoft.Win32;
using Xunit;

namespace Start360.Tests
{
	/// <summary>
	/// Runs Start360's Main in this process with no ArcMap install folder in the registry. The
	/// machine hive is moved to a temp folder (Mono's MONO_REGISTRY_PATH, read at the first
	/// registry use); the user-hive keys the program touches are saved and put back. Message
	/// boxes are answered by pressing their buttons, as a user would.
	/// </summary>
	public class StartArcMapTests : IDisposable
	{
		private static readonly string MachineStore = Path.Combine(Path.GetTempPath(), "Start360Tests_" + Guid.NewGuid().ToString("N"));
		private const string Release = "10.5";
		private static readonly string SettingsPath = (IntPtr.Size == 8 ? @"SOFTWARE\Wow6432Node\ESRI\Desktop" : @"SOFTWARE\ESRI\Desktop") + Release + @"\ArcMap\Settings";
		private const string GettingStartedPath = @"SOFTWARE\ESRI\Desktop" + Release + @"\ArcMap\Settings\GettingStarted";
		private const string ProductPath = RenmeLix.Utility.CVInfo.S360RegProductKey;
		private const string StartFailure = ": Unable to start ArcMap";
		private readonly Dictionary<string, object> _SavedUser = new Dictionary<string, object>();
		private readonly bool _EsriExisted;
		private readonly bool _ProductExisted;

		static StartArcMapTests()
		{
			Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", MachineStore);
			AppDomain.CurrentDomain.ProcessExit += (s, e) =>
			{
				try { Directory.Delete(MachineStore, true); } catch (IOException) { }
			};
		}

		public StartArcMapTests()
		{
			// The machine hive must be the temp one, or the test would read a real install.
			using (RegistryKey probe = Registry.LocalMachine.CreateSubKey(@"SOFTWARE\Start360Tests"))
				Assert.True(Directory.Exists(MachineStore), "machine registry not redirected");
			using (RegistryKey k = Registry.CurrentUser.OpenSubKey(@"SOFTWARE\ESRI"))
				_EsriExisted = k != null;
			using (RegistryKey k = Registry.CurrentUser.OpenSubKey(@"SOFTWARE\RenmeLix"))
				_ProductExisted = k != null;
			using (RegistryKey k = Registry.CurrentUser.OpenSubKey(GettingStartedPath))
				_SavedUser["AddDataOnStartup"] = k?.GetValue("AddDataOnStartup");
			using (RegistryKey k = Registry.CurrentUser.OpenSubKey(ProductPath))
			{
				_SavedUser["StartingUp"] = k?.GetValue("StartingUp");
				_SavedUser["ShowStartupError"] = k?.GetValue("ShowStartupError");
			}
			Registry.LocalMachine.DeleteSubKeyTree(@"SOFTWARE\Wow6432Node", false);
			Registry.LocalMachine.DeleteSubKeyTree(@"SOFTWARE\ESRI", false);
		}

		public void Dispose()
		{
			foreach (string key in new[] { @"SOFTWARE\Wow6432Node", @"SOFTWARE\ESRI", @"SOFTWARE\Start360Tests" })
				Registry.LocalMachine.DeleteSubKeyTree(key, false);
			if (_ProductExisted)
			{
				using (RegistryKey k = Registry.CurrentUser.CreateSubKey(ProductPath))
				{
					Restore(k, "StartingUp");
					Restore(k, "ShowStartupError");
				}
			}
			else
				Registry.CurrentUser.DeleteSubKeyTree(@"SOFTWARE\RenmeLix", false);
			if (_EsriExisted)
			{
				using (RegistryKey k = Registry.CurrentUser.CreateSubKey(GettingStartedPath))
					Restore(k, "AddDataOnStartup");
			}
			else
				Registry.CurrentUser.DeleteSubKeyTree(@"SOFTWARE\ESRI", false);
		}

		private void Restore(RegistryKey k, string name)
		{
			if (_SavedUser[name] == null)
				k.DeleteValue(name, false);
			else
				k.SetValue(name, _SavedUser[name]);
		}

		/// <summary>
		/// Runs Main and answers each message box with the button named in answers (OK when
		/// none is left). Returns the texts of the boxes shown.
		/// </summary>
		private static List<string> RunStart360(params string[] answers)
		{
			string exe = Path.Combine(Path.GetDirectoryName(typeof(StartArcMapTests).Assembly.Location), "Start360.exe");
			MethodInfo main = Assembly.LoadFrom(exe).EntryPoint;
			Exception error = null;
			Thread thread = new Thread(() =>
			{
				try { main.Invoke(null, null); }
				catch (Exception ex) { error = ex; }
			});
			thread.Start();

			List<string> texts = new List<string>();
			Queue<string> pending = new Queue<string>(answers);
			DateTime end = DateTime.Now.AddSeconds(20);
			while (thread.IsAlive && DateTime.Now < end)
			{
				Thread.Sleep(50);
				Form box = null;
				foreach (Form f in Application.OpenForms)
					box = f;
				if (box == null || !box.Visible || box.Tag as string == "answered")
					continue;
				box.Tag = "answered";
				FieldInfo text = box.GetType().GetField("msgbox_text", BindingFlags.NonPublic | BindingFlags.Instance);
				texts.Add(box.Text + ": " + (text != null ? text.GetValue(box) : ""));
				string answer = pending.Count > 0 ? pending.Dequeue() : "OK";
				box.Invoke((Action)(() =>
				{
					foreach (Control c in box.Controls)
						if (c is Button && c.Text == answer)
							((Button)c).PerformClick();
				}));
			}
			Assert.False(thread.IsAlive, "Start360 did not finish");
			Assert.Null(error);
			return texts;
		}

		private static void SetArcMapSettings()
		{
			using (RegistryKey k = Registry.LocalMachine.CreateSubKey(SettingsPath))
			{
				k.SetValue("StartupProgID", "Map.Start");
				k.SetValue("ShowStartup", 0);
			}
			using (RegistryKey k = Registry.CurrentUser.CreateSubKey(GettingStartedPath))
				k.SetValue("AddDataOnStartup", 0);
		}

		[Fact]
		public void NoInstallFolder_ShowsUnableToStartAndPutsSettingsBack()
		{
			SetArcMapSettings();

			List<string> texts = RunStart360();

			Assert.Single(texts, t => t.EndsWith(StartFailure));
			using (RegistryKey k = Registry.LocalMachine.OpenSubKey(SettingsPath))
			{
				Assert.Equal("Map.Start", k.GetValue("StartupProgID"));
				Assert.Equal(0, k.GetValue("ShowStartup"));
			}
			using (RegistryKey k = Registry.CurrentUser.OpenSubKey(GettingStartedPath))
				Assert.Equal(0, k.GetValue("AddDataOnStartup"));
			// The launch was flagged for the welcome dialog before ArcMap was looked for.
			using (RegistryKey k = Registry.CurrentUser.OpenSubKey(ProductPath))
				Assert.Equal(1, k.GetValue("StartingUp"));
		}

		[Fact]
		public void NoArcMapSettings_AsksOnceAboutPermissionsThenOnlyReportsTheStartFailure()
		{
			using (RegistryKey k = Registry.CurrentUser.CreateSubKey(ProductPath))
				k.DeleteValue("ShowStartupError", false);

			// Answering No to "see this message again" is remembered.
			List<string> first = RunStart360("No");
			Assert.Equal(2, first.Count);
			Assert.Contains("You do not have permissions", first[0]);
			Assert.EndsWith(StartFailure, first[1]);
			using (RegistryKey k = Registry.CurrentUser.OpenSubKey(ProductPath))
				Assert.Equal(0, k.GetValue("ShowStartupError"));

			List<string> second = RunStart360();
			Assert.Single(second, t => t.EndsWith(StartFailure));
			// Nothing was written to the missing ArcMap settings.
			Assert.Null(Registry.LocalMachine.OpenSubKey(SettingsPath));
		}
	}
}
