/*
 * Drives the licence wizard form by setting its controls and clicking its buttons, all found by
 * name. After each step it checks which panel is visible and what LicenseRegistry holds. Each test
 * first sets the licence type, port and file through a LicenseTestScope and only then creates the
 * wizard, so the wizard starts from those settings. The scope's Server supplies the port that
 * network activation is pointed at. Expected texts come from LicenseTestScope.S rather than
 * literals, so the assertions follow whatever text the scope resolves for each name.
 */
using System;
using System.IO;
using System.Windows.Forms;
using RenmeLix.License;
using Xunit;

namespace RenmeLix.License.Tests
{
	/// <summary>
	/// The licence wizard as License.Main shows it (ShowServer on), with the licence settings
	/// pointed at the licence server stand-in on this machine.
	/// </summary>
	public class LicenseWizardTests
	{
		private static string S(string name)
		{
			return LicenseTestScope.S(name);
		}

		private static T Find<T>(Form form, string name) where T : Control
		{
			// Find with searchAllChildren true reaches controls nested in panels. Index 0 throws
			// IndexOutOfRangeException when no control has the name, and the cast throws when the
			// type differs, so a renamed control fails here.
			return (T)form.Controls.Find(name, true)[0];
		}

		private static void Next(LicenseWizard wizard)
		{
			// Button.PerformClick raises Click only when the button can be selected, that is
			// visible and enabled, so a click on a hidden or disabled Next does nothing rather
			// than throwing.
			Find<Button>(wizard, "btnNext").PerformClick();
		}

		private static LicenseWizard Open()
		{
			LicenseWizard wizard = new LicenseWizard();
			wizard.ShowServer = true;
			// Show is needed before any click: PerformClick requires a visible button, and a
			// panel's Visible getter is false while its form is hidden, so the Visible assertions
			// would fail on an unshown wizard.
			wizard.Show();
			return wizard;
		}

		[Fact]
		public void Wizard_ShowsLicense_SavesServerSettings_AndServerRefuses()
		{
			using (LicenseTestScope scope = new LicenseTestScope())
			{
				// The licence file path carries a fresh GUID and is never created, so the
				// configured file cannot exist.
				scope.Use(ecv_LicType.Fixed, 0, Path.Combine(Path.GetTempPath(), "missing-" + Guid.NewGuid() + ".lic"));
				using (LicenseWizard wizard = Open())
				{
					string current = Find<Label>(wizard, "lblCurrent").Text;
					Assert.StartsWith(S("str_lic_activation_license_single"), current);
					Assert.Contains("KeyLib32", current, StringComparison.OrdinalIgnoreCase);

					// The first Next leaves the current-licence page. With network chosen, the
					// second shows the server page, and the third saves the settings and tries the
					// server.
					Next(wizard);
					Find<RadioButton>(wizard, "rbNetwork").Checked = true;
					Next(wizard);
					Assert.True(Find<Panel>(wizard, "pnlServer").Visible);
					Find<TextBox>(wizard, "txtServer").Text = "localhost";
					Find<TextBox>(wizard, "txtPort").Text = scope.Server.Port.ToString();
					Next(wizard);

					// Reading the settings back after the attempt has already failed shows the
					// wizard writes them before contacting the server.
					LicenseRegistrySettings saved = LicenseRegistry.ReadLicenseSetting();
					Assert.Equal(ecv_LicType.Network, saved.Type);
					Assert.Equal("localhost", saved.ServerName);
					Assert.Equal(scope.Server.Port, saved.ServerPort);

					Assert.True(Find<Panel>(wizard, "pnlResult").Visible);
					Assert.Equal(S("caption_lic_activation_failed"), Find<Label>(wizard, "lblCaption").Text);
					Assert.Contains(S("err_lic_server_refused"), Find<Label>(wizard, "lblResult").Text);

					Find<Button>(wizard, "btnCancel").PerformClick();
					// Cancel after this failed network attempt still yields OK, whereas the file
					// attempt in the third test yields Cancel.
					Assert.Equal(DialogResult.OK, wizard.DialogResult);
				}
			}
		}

		[Fact]
		public void Wizard_EmptyServerName_IsCaught()
		{
			using (LicenseTestScope scope = new LicenseTestScope())
			{
				scope.Use(ecv_LicType.Network, scope.Server.Port);
				using (LicenseWizard wizard = Open())
				{
					Next(wizard);
					// The network option comes preselected from the stored licence type, without
					// being clicked.
					Assert.True(Find<RadioButton>(wizard, "rbNetwork").Checked);
					Next(wizard);
					// A whitespace-only name is rejected like an empty one, so the check must
					// ignore surrounding spaces.
					Find<TextBox>(wizard, "txtServer").Text = "  ";
					Next(wizard);

					// The wizard stays on the server page and the stored name is unchanged, so
					// validation runs before anything is saved.
					Assert.True(Find<Panel>(wizard, "pnlServer").Visible);
					Assert.Equal(S("str_lic_server_instructions"), Find<Label>(wizard, "lblServerError").Text);
					Assert.Equal("localhost", LicenseRegistry.ReadLicenseSetting().ServerName);
				}
			}
		}

		[Fact]
		public void Wizard_WebManualAndFileActivation_EndInRefusal()
		{
			using (LicenseTestScope scope = new LicenseTestScope())
			{
				string file = Path.Combine(Path.GetTempPath(), "missing-" + Guid.NewGuid() + ".lic");
				scope.Use(ecv_LicType.Network, scope.Server.Port);
				using (LicenseWizard wizard = Open())
				{
					Next(wizard);
					Find<RadioButton>(wizard, "rbSingle").Checked = true;
					Next(wizard);
					Find<RadioButton>(wizard, "rbAuto").Checked = true;
					Next(wizard);
					// The non-digit in 12x makes the wizard stay on the automatic page with a
					// numbers-only error.
					Find<TextBox>(wizard, "txtLicID").Text = "12x";
					Next(wizard);
					Assert.Equal(S("err_lic_activation_licenseid_numbers_only"), Find<Label>(wizard, "lblAutoError").Text);
					Find<TextBox>(wizard, "txtLicID").Text = "12345";
					Find<TextBox>(wizard, "txtPassword").Text = "abc123";
					Next(wizard);
					Assert.Equal(S("caption_lic_activation_unexpected_error"), Find<Label>(wizard, "lblCaption").Text);
					Assert.Contains(S("err_lic_activation_unexpected_error_message"), Find<Label>(wizard, "lblResult").Text);

					// Two Backs lead from the result page past the entry page to the
					// activation-method choice.
					Find<Button>(wizard, "btnBack").PerformClick();
					Find<Button>(wizard, "btnBack").PerformClick();
					Find<RadioButton>(wizard, "rbManual").Checked = true;
					Next(wizard);
					Find<TextBox>(wizard, "txtManualID").Text = "12345";
					Find<TextBox>(wizard, "txtRegCode1").Text = "1";
					Find<TextBox>(wizard, "txtRegCode2").Text = "2";
					Find<TextBox>(wizard, "txtRegCode3").Text = "3";
					Next(wizard);
					Assert.Equal(S("caption_lic_activation_unexpected_error"), Find<Label>(wizard, "lblCaption").Text);

					Find<Button>(wizard, "btnBack").PerformClick();
					Find<Button>(wizard, "btnBack").PerformClick();
					Find<RadioButton>(wizard, "rbFile").Checked = true;
					Next(wizard);
					Find<TextBox>(wizard, "txtFile").Text = file;
					Next(wizard);
					Assert.Equal(S("caption_lic_activation_failed"), Find<Label>(wizard, "lblCaption").Text);
					Assert.StartsWith(S("err_lic_find_license_file_because"), Find<Label>(wizard, "lblResult").Text);

					// nothing was activated, so the settings stay
					Assert.Equal(ecv_LicType.Network, LicenseRegistry.ReadLicenseSetting().Type);
					Find<Button>(wizard, "btnCancel").PerformClick();
					// Here Cancel gives Cancel, unlike the first test, where network settings had
					// been saved.
					Assert.Equal(DialogResult.Cancel, wizard.DialogResult);
				}
			}
		}
	}
}
