/*
 * A Windows Forms wizard that stacks every step as a hidden panel in the same spot and shows one
 * at a time through ShowPage, with _Page recording the current panel so that Next and Back can
 * decide where to go. OnLoad fills the fields from LicenseRegistry and describes the license now
 * in use. The network branch checks the server and port, writes them to the registry and then asks
 * that server for a license through NetworkLicenseClient. The file branches activate over the
 * Internet or with registration codes, or they check a file the user picks, and they write its
 * path and type to the registry only when the license proves valid. Every outcome appears on
 * pnlResult, and Back on that page returns to the step it came from; closing gives DialogResult.OK
 * once any registry write has happened.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using RenmeLix.Analysis;
using RenmeLix.Utility;

namespace RenmeLix.License
{
	/// <summary>
	/// Wizard that shows the current license, lets the user choose the license type, and sets it
	/// up: the license server of a network license, or activation of a license file over the
	/// Internet, with registration codes, or from an existing file. Settings go to the registry
	/// (LicenseRegistry); DialogResult is OK once they were changed.
	/// </summary>
	public class LicenseWizard : Form
	{
		#region Private Members

		/// <summary>
		/// This is read only in OnLoad, so it must be set before the form is shown; it hides
		/// rbServerMachine and stops a stored Server type from checking it.
		/// </summary>
		private bool _ShowServer = false;
		/// <summary>
		/// Like ShowServer, this takes effect only when set before the form loads, and it hides the
		/// port label and text box.
		/// </summary>
		private bool _AdvancedOptions = true;
		/// <summary>
		/// This becomes true after any registry write and stays true, even when the server test or
		/// a later step fails. btnCancel_Click turns it into DialogResult.OK.
		/// </summary>
		private bool _Saved = false;
		/// <summary>
		/// This is null until OnLoad calls ShowPage. btnNext_Click and btnBack_Click compare it
		/// against each panel.
		/// </summary>
		private Panel _Page;
		/// <summary>
		/// ShowResult records this before switching pages, so Back from pnlResult returns to the
		/// server, activation or file step.
		/// </summary>
		private Panel _ResultFrom;

		private Label lblCaption;
		private Label lblDescription;
		private Button btnBack;
		private Button btnNext;
		private Button btnCancel;

		private Panel pnlWelcome;
		private Label lblWelcome;
		private Label lblCurrent;

		private Panel pnlType;
		private RadioButton rbSingle;
		private RadioButton rbServerMachine;
		private RadioButton rbNetwork;

		private Panel pnlServer;
		private TextBox txtServer;
		private Label lblPort;
		private TextBox txtPort;
		private Label lblServerError;

		private Panel pnlMethod;
		private RadioButton rbAuto;
		private RadioButton rbManual;
		private RadioButton rbFile;

		private Panel pnlAuto;
		private TextBox txtLicID;
		private TextBox txtPassword;
		private Label lblAutoError;

		private Panel pnlManual;
		private TextBox txtManualID;
		private TextBox txtRegCode1;
		private TextBox txtRegCode2;
		private TextBox txtRegCode3;
		private Label lblManualError;

		private Panel pnlFile;
		private TextBox txtFile;
		private Button btnBrowse;
		private Label lblFileError;

		private Panel pnlResult;
		private Label lblResult;

		#endregion

		public LicenseWizard()
		{
			InitializeComponent();
		}

		/// <summary>
		/// Offer "This computer is the license server" among the license types.
		/// </summary>
		public bool ShowServer
		{
			get { return _ShowServer; }
			set { _ShowServer = value; }
		}

		/// <summary>
		/// Let the user change the port of the license server.
		/// </summary>
		public bool AdvancedOptions
		{
			get { return _AdvancedOptions; }
			set { _AdvancedOptions = value; }
		}

		private static string S(string name)
		{
			return LicenseUtilities.LoadString(name);
		}

		#region Layout

		/// <summary>
		/// The header labels, buttons and every page are built in code. The error labels and option
		/// texts are localized through S.
		/// </summary>
		private void InitializeComponent()
		{
			this.lblCaption = new Label();
			this.lblDescription = new Label();
			this.btnBack = new Button();
			this.btnNext = new Button();
			this.btnCancel = new Button();
			this.SuspendLayout();

			this.lblCaption.Name = "lblCaption";
			this.lblCaption.Font = new Font(this.Font, FontStyle.Bold);
			this.lblCaption.SetBounds(12, 10, 456, 20);
			this.lblDescription.Name = "lblDescription";
			this.lblDescription.SetBounds(12, 32, 456, 32);

			this.btnBack.Name = "btnBack";
			this.btnBack.Text = "< Back";
			this.btnBack.SetBounds(222, 330, 75, 23);
			this.btnBack.Click += new EventHandler(this.btnBack_Click);
			this.btnNext.Name = "btnNext";
			this.btnNext.Text = "Next >";
			this.btnNext.SetBounds(302, 330, 75, 23);
			this.btnNext.Click += new EventHandler(this.btnNext_Click);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.Text = "Cancel";
			this.btnCancel.SetBounds(393, 330, 75, 23);
			this.btnCancel.Click += new EventHandler(this.btnCancel_Click);

			this.pnlWelcome = NewPage("pnlWelcome");
			this.lblWelcome = NewLabel(pnlWelcome, "lblWelcome", S("str_lic_activation_renmelix") + Environment.NewLine + Environment.NewLine + S("str_lic_activation_before_you_begin"), 0, 60);
			this.lblCurrent = NewLabel(pnlWelcome, "lblCurrent", "", 70, 150);

			this.pnlType = NewPage("pnlType");
			this.rbSingle = NewOption(pnlType, "rbSingle", S("rb_lic_single_user_machine"), 0);
			this.rbServerMachine = NewOption(pnlType, "rbServerMachine", S("rb_lic_server_machine"), 28);
			this.rbNetwork = NewOption(pnlType, "rbNetwork", S("rb_lic_on_another_machine"), 56);
			this.rbSingle.Checked = true;

			this.pnlServer = NewPage("pnlServer");
			NewLabel(pnlServer, "lblServerInstructions", S("str_lic_server_instructions"), 0, 36);
			NewLabel(pnlServer, "lblServer", "Server:", 44, 20).Width = 80;
			this.txtServer = NewText(pnlServer, "txtServer", 90, 42, 250);
			this.lblPort = NewLabel(pnlServer, "lblPort", "Port:", 72, 20);
			this.lblPort.Width = 80;
			this.txtPort = NewText(pnlServer, "txtPort", 90, 70, 80);
			this.lblServerError = NewError(pnlServer, "lblServerError");

			this.pnlMethod = NewPage("pnlMethod");
			this.rbAuto = NewOption(pnlMethod, "rbAuto", S("caption_lic_auto_activation"), 0);
			this.rbManual = NewOption(pnlMethod, "rbManual", S("str_lic_manual_activation"), 28);
			this.rbFile = NewOption(pnlMethod, "rbFile", S("str_lic_find_license_file"), 56);
			this.rbAuto.Checked = true;

			this.pnlAuto = NewPage("pnlAuto");
			NewLabel(pnlAuto, "lblAutoInstructions", S("str_lic_auto_activation_instructions"), 0, 36);
			NewLabel(pnlAuto, "lblLicID", S("str_lic_id"), 44, 20).Width = 80;
			this.txtLicID = NewText(pnlAuto, "txtLicID", 90, 42, 150);
			NewLabel(pnlAuto, "lblPassword", S("str_lic_passsword"), 72, 20).Width = 80;
			this.txtPassword = NewText(pnlAuto, "txtPassword", 90, 70, 150);
			this.txtPassword.UseSystemPasswordChar = true;
			this.lblAutoError = NewError(pnlAuto, "lblAutoError");

			this.pnlManual = NewPage("pnlManual");
			NewLabel(pnlManual, "lblManualInstructions", S("str_lic_manual_activation_instructions"), 0, 36);
			NewLabel(pnlManual, "lblManualID", S("str_lic_id"), 44, 20).Width = 80;
			this.txtManualID = NewText(pnlManual, "txtManualID", 90, 42, 150);
			NewLabel(pnlManual, "lblRegCodes", "Codes:", 72, 20).Width = 80;
			this.txtRegCode1 = NewText(pnlManual, "txtRegCode1", 90, 70, 90);
			this.txtRegCode2 = NewText(pnlManual, "txtRegCode2", 190, 70, 90);
			this.txtRegCode3 = NewText(pnlManual, "txtRegCode3", 290, 70, 90);
			this.lblManualError = NewError(pnlManual, "lblManualError");

			this.pnlFile = NewPage("pnlFile");
			NewLabel(pnlFile, "lblFileInstructions", S("str_lic_find_license_file_instructions"), 0, 36);
			this.txtFile = NewText(pnlFile, "txtFile", 0, 42, 340);
			this.btnBrowse = new Button();
			this.btnBrowse.Name = "btnBrowse";
			this.btnBrowse.Text = "Browse...";
			this.btnBrowse.SetBounds(350, 41, 80, 23);
			this.btnBrowse.Click += new EventHandler(this.btnBrowse_Click);
			this.pnlFile.Controls.Add(this.btnBrowse);
			this.lblFileError = NewError(pnlFile, "lblFileError");

			this.pnlResult = NewPage("pnlResult");
			this.lblResult = NewLabel(pnlResult, "lblResult", "", 0, 240);

			this.Controls.Add(this.lblCaption);
			this.Controls.Add(this.lblDescription);
			this.Controls.Add(this.btnBack);
			this.Controls.Add(this.btnNext);
			this.Controls.Add(this.btnCancel);
			this.AcceptButton = this.btnNext;
			this.ClientSize = new Size(480, 364);
			this.FormBorderStyle = FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "LicenseWizard";
			this.StartPosition = FormStartPosition.CenterScreen;
			this.Text = S("title_lic_activation_page");
			this.ResumeLayout(false);
		}

		/// <summary>
		/// Every page gets the same bounds, 12,70 with a size of 456 by 250, below the caption and
		/// above the buttons. Each starts hidden so that only ShowPage makes one visible.
		/// </summary>
		private Panel NewPage(string name)
		{
			Panel page = new Panel();
			page.Name = name;
			page.SetBounds(12, 70, 456, 250);
			page.Visible = false;
			this.Controls.Add(page);
			return page;
		}

		/// <summary>
		/// Labels span the full page width. Field captions are narrowed to 80 afterwards so that
		/// the text boxes at left 90 fit beside them.
		/// </summary>
		private static Label NewLabel(Panel page, string name, string text, int top, int height)
		{
			Label label = new Label();
			label.Name = name;
			label.Text = text;
			label.SetBounds(0, top, 456, height);
			page.Controls.Add(label);
			return label;
		}

		/// <summary>
		/// The error label sits at top 110, below the input rows at 42 and 70, which are 20 high.
		/// </summary>
		private static Label NewError(Panel page, string name)
		{
			Label label = NewLabel(page, name, "", 110, 60);
			label.ForeColor = Color.Red;
			return label;
		}

		private static RadioButton NewOption(Panel page, string name, string text, int top)
		{
			RadioButton option = new RadioButton();
			option.Name = name;
			option.Text = text;
			option.SetBounds(0, top, 456, 24);
			page.Controls.Add(option);
			return option;
		}

		private static TextBox NewText(Panel page, string name, int left, int top, int width)
		{
			TextBox text = new TextBox();
			text.Name = name;
			text.SetBounds(left, top, width, 20);
			page.Controls.Add(text);
			return text;
		}

		#endregion

		#region Pages

		/// <summary>
		/// The visibility flags are applied here rather than in the constructor, so values set on
		/// ShowServer and AdvancedOptions after construction still count.
		/// </summary>
		protected override void OnLoad(EventArgs e)
		{
			base.OnLoad(e);

			this.rbServerMachine.Visible = _ShowServer;
			this.lblPort.Visible = _AdvancedOptions;
			this.txtPort.Visible = _AdvancedOptions;

			LicenseRegistrySettings settings = LicenseRegistry.ReadLicenseSetting();
			if (settings != null)
			{
				// Checking one radio button clears rbSingle. A stored Server type with ShowServer
				// false checks neither option, so rbSingle stays selected.
				this.rbNetwork.Checked = settings.Type == ecv_LicType.Network;
				this.rbServerMachine.Checked = _ShowServer && settings.Type == ecv_LicType.Server;
				this.txtServer.Text = settings.ServerName;
				// A missing port value reads back as 0 and shows as "0", which SaveServer rejects.
				this.txtPort.Text = settings.ServerPort.ToString();
				this.txtFile.Text = settings.File;
			}
			ShowCurrentLicense(settings);
			ShowPage(this.pnlWelcome);
		}

		/// <summary>
		/// Describes the license now in use, as the license provider sees it.
		/// </summary>
		private void ShowCurrentLicense(LicenseRegistrySettings settings)
		{
			// Null means ReadLicenseSetting found no license key, and in that case no license
			// object is created.
			if (settings == null)
			{
				this.lblCurrent.Text = S("err_lic_missing_registry_key_message");
				return;
			}

			string sText;
			using (CVLicense license = new CVLicense())
			{
				if (license.LicenseType == ecv_LicenseType.SingleSeat)
					sText = S("str_lic_activation_license_single") + ": " + license.LicenseFile;
				else if (license.LicenseType == ecv_LicenseType.NetworkClient)
					sText = S("str_lic_activation_license_network") + ": " + license.LicenseServer + ":" + license.ServerPort;
				else
					sText = license.LicenseType.ToString();

				// The check takes a license for product 0 and releases it at once, so describing
				// the license leaves none held.
				ICVLicenseStatus status = license.RequestLicense(0);
				license.ReleaseLicense(0);

				if (status.IsValid)
					sText += Environment.NewLine + S("str_lic_activation_complete_message");
				else
					sText += Environment.NewLine + status.Title + Environment.NewLine + status.UserReason;
			}
			this.lblCurrent.Text = sText;
		}

		private void ShowPage(Panel page)
		{
			if (_Page != null)
				_Page.Visible = false;
			_Page = page;
			page.Visible = true;

			// pnlResult has no branch here; ShowResult sets its caption after this call.
			if (page == pnlWelcome)
				SetCaption("title_lic_activation_welcome", null);
			else if (page == pnlType)
				SetCaption("title_lic_activation_page", "str_lic_activation_type_license");
			else if (page == pnlServer)
				SetCaption("caption_lic_server", "description_lic_server");
			else if (page == pnlMethod)
				SetCaption("title_lic_activation_page", "str_lic_activation_select_method");
			else if (page == pnlAuto)
				SetCaption("caption_lic_auto_activation", "description_lic_auto_activation");
			else if (page == pnlManual)
				SetCaption("caption_lic_manual_activation", "str_lic_manual_activation");
			else if (page == pnlFile)
				SetCaption("caption_lic_find_license_file", "description_lic_find_license_file");

			// Back is disabled on the first page, Next is hidden on the result page, and Cancel
			// reads Finish there, because the result page is the last step.
			this.btnBack.Enabled = page != pnlWelcome;
			this.btnNext.Visible = page != pnlResult;
			this.btnCancel.Text = page == pnlResult ? "Finish" : "Cancel";
		}

		private void SetCaption(string caption, string description)
		{
			this.lblCaption.Text = S(caption);
			this.lblDescription.Text = description == null ? "" : S(description);
		}

		/// <summary>
		/// Shows the outcome of the step on the page it was taken from.
		/// </summary>
		private void ShowResult(string caption, string description, string message)
		{
			// This must be captured before ShowPage replaces _Page.
			_ResultFrom = _Page;
			ShowPage(this.pnlResult);
			SetCaption(caption, description);
			this.lblResult.Text = message;
		}

		private void ShowUnexpectedError(Exception ex)
		{
			LogFile.LogError("License activation failed: " + ex.ToString());
			ShowResult("caption_lic_activation_unexpected_error", "description_lic_activation_unexpected_error",
				S("err_lic_activation_unexpected_error_message") + Environment.NewLine + Environment.NewLine +
				S("err_lic_activation_unexpected_error_technical") + Environment.NewLine + ex.Message + Environment.NewLine + Environment.NewLine +
				S("err_lic_error_logged_message"));
		}

		#endregion

		#region Steps

		/// <summary>
		/// pnlType sends both the single-user and the server-machine choice to pnlMethod; only
		/// rbNetwork leads to pnlServer. pnlResult has no branch because Next is hidden there.
		/// </summary>
		private void btnNext_Click(object sender, EventArgs e)
		{
			if (_Page == pnlWelcome)
				ShowPage(pnlType);
			else if (_Page == pnlType)
				ShowPage(rbNetwork.Checked ? pnlServer : pnlMethod);
			else if (_Page == pnlServer)
				SaveServer();
			else if (_Page == pnlMethod)
				ShowPage(rbAuto.Checked ? pnlAuto : (rbManual.Checked ? pnlManual : pnlFile));
			else if (_Page == pnlAuto)
				WebActivate();
			else if (_Page == pnlManual)
				ManualActivate();
			else if (_Page == pnlFile)
				UseLicenseFile();
		}

		/// <summary>
		/// The else branch covers pnlAuto, pnlManual and pnlFile, which all return to pnlMethod.
		/// </summary>
		private void btnBack_Click(object sender, EventArgs e)
		{
			if (_Page == pnlResult)
				ShowPage(_ResultFrom);
			else if (_Page == pnlType)
				ShowPage(pnlWelcome);
			else if (_Page == pnlServer || _Page == pnlMethod)
				ShowPage(pnlType);
			else
				ShowPage(pnlMethod);
		}

		private void btnCancel_Click(object sender, EventArgs e)
		{
			this.DialogResult = _Saved ? DialogResult.OK : DialogResult.Cancel;
			Close();
		}

		private void btnBrowse_Click(object sender, EventArgs e)
		{
			using (OpenFileDialog dialog = new OpenFileDialog())
			{
				dialog.Title = S("str_lic_find_file_dialog_title");
				dialog.Filter = S("str_lic_find_file_dialog_filter");
				if (dialog.ShowDialog(this) == DialogResult.OK)
					this.txtFile.Text = dialog.FileName;
			}
		}

		/// <summary>
		/// The license type chosen for a license file.
		/// </summary>
		private ecv_LicType FileLicenseType
		{
			// Any choice other than rbServerMachine, including rbSingle, records the file as
			// Fixed.
			get { return rbServerMachine.Checked ? ecv_LicType.Server : ecv_LicType.Fixed; }
		}

		/// <summary>
		/// Saves the license server settings and asks the server for a license.
		/// </summary>
		private void SaveServer()
		{
			int nPort = 0;
			string sServer = this.txtServer.Text.Trim();

			// The server name must be non-blank after trimming, and the port must parse as a
			// positive Int32. For example, "4000" passes, while "0", "-1" or "abc" show the
			// instructions again.
			if (sServer.Length == 0 || !Int32.TryParse(this.txtPort.Text.Trim(), out nPort) || nPort <= 0)
			{
				this.lblServerError.Text = S("str_lic_server_instructions");
				return;
			}
			this.lblServerError.Text = "";

			LicenseRegistrySettings settings = LicenseRegistry.ReadLicenseSetting();
			if (settings == null)
				settings = new LicenseRegistrySettings();
			settings.Type = ecv_LicType.Network;
			settings.ServerName = sServer;
			settings.ServerPort = nPort;
			// The settings are saved before the connection test, so they stay, and _Saved is set,
			// even when the server turns out to be unreachable.
			LicenseRegistry.SaveLicenseSetting(settings);
			_Saved = true;

			NetworkLicenseClient client = new NetworkLicenseClient();
			try
			{
				// Connect throws LicenseException for a blank name or a failed socket connect.
				// Other exceptions are not caught here and reach the click handler once finally
				// has disposed the client.
				client.Connect(sServer, nPort);
				// GetLicense(0) raises LicenseStatusReceived. It returns a server-not-found status
				// when Ask gets no answer within its timeout.
				ICVLicenseStatus status = client.GetLicense(0);
				client.ReleaseLicense(0);

				if (status.IsValid)
					ShowResult("caption_lic_activation_complete", "description_lic_activation_complete", S("str_lic_activation_complete_message"));
				else
					ShowResult("caption_lic_activation_failed", "description_lic_activation_failed", status.Title + Environment.NewLine + status.UserReason);
			}
			catch (LicenseException ex)
			{
				ShowResult("caption_lic_activation_failed", "description_lic_activation_failed", ex.Message);
			}
			finally
			{
				client.Dispose();
			}
		}

		private void WebActivate()
		{
			int nLicenseID;
			// The ID is accepted only when it parses as an Int32, so a leading sign such as "-12"
			// is also accepted.
			if (!Int32.TryParse(this.txtLicID.Text.Trim(), out nLicenseID))
			{
				this.lblAutoError.Text = S("err_lic_activation_licenseid_numbers_only");
				return;
			}
			// Char.IsLetterOrDigit accepts Unicode letters too, and an empty password passes this
			// loop.
			foreach (char c in this.txtPassword.Text)
			{
				if (!Char.IsLetterOrDigit(c))
				{
					this.lblAutoError.Text = S("err_lic_activation_password_alpha_only");
					return;
				}
			}
			this.lblAutoError.Text = "";

			try
			{
				// Any exception thrown while writing the configured license file goes to
				// ShowUnexpectedError, which logs the full exception text before showing the
				// result page.
				FixedLicenseClient writer = new FixedLicenseClient(LicenseConfiguration.LicenseFileFullPath);
				ShowActivation(writer.WebActivate(nLicenseID, this.txtPassword.Text));
			}
			catch (Exception ex)
			{
				ShowUnexpectedError(ex);
			}
		}

		private void ManualActivate()
		{
			int nLicenseID;
			int nCode1, nCode2, nCode3;
			if (!Int32.TryParse(this.txtManualID.Text.Trim(), out nLicenseID))
			{
				this.lblManualError.Text = S("err_lic_activation_licenseid_numbers_only");
				return;
			}
			// All three codes must parse as Int32. The checks stop at the first failure, so a
			// later code is not checked once an earlier one fails.
			if (!Int32.TryParse(this.txtRegCode1.Text.Trim(), out nCode1) || !Int32.TryParse(this.txtRegCode2.Text.Trim(), out nCode2) || !Int32.TryParse(this.txtRegCode3.Text.Trim(), out nCode3))
			{
				this.lblManualError.Text = S("err_lic_activation_registration_code_numbers_only");
				return;
			}
			this.lblManualError.Text = "";

			try
			{
				FixedLicenseClient writer = new FixedLicenseClient(LicenseConfiguration.LicenseFileFullPath);
				ShowActivation(writer.ManualActivate(nLicenseID, nCode1, nCode2, nCode3));
			}
			catch (Exception ex)
			{
				ShowUnexpectedError(ex);
			}
		}

		/// <summary>
		/// An activated license file becomes the license of this computer.
		/// </summary>
		private void ShowActivation(ICVLicenseActivationStatus status)
		{
			// The registry gets the configured file path and type only on a valid status; a failed
			// activation leaves the registry and _Saved as they were.
			if (status.IsValid)
			{
				LicenseRegistry.SaveLicenseInfo(LicenseConfiguration.LicenseFileFullPath, FileLicenseType);
				_Saved = true;
				ShowResult("caption_lic_activation_complete", "description_lic_activation_complete", S("str_lic_activation_complete_message"));
			}
			else
			{
				ShowResult("caption_lic_activation_failed", "description_lic_activation_failed", status.UserMessage);
			}
		}

		/// <summary>
		/// A valid license file chosen by the user becomes the license of this computer.
		/// </summary>
		private void UseLicenseFile()
		{
			// The trimmed text is passed on as typed, even when empty. Unlike the activation
			// steps, no exception is caught here, and finally still disposes the client.
			string sFile = this.txtFile.Text.Trim();
			FixedLicenseClient client = new FixedLicenseClient(sFile);
			try
			{
				ICVLicenseStatus status = client.GetLicense(0);
				if (status.IsValid)
				{
					// The chosen file's own path, not the configured license path, is recorded.
					LicenseRegistry.SaveLicenseInfo(sFile, FileLicenseType);
					_Saved = true;
					ShowResult("caption_lic_activation_complete", "description_lic_activation_complete", S("str_lic_activation_complete_message"));
				}
				else
				{
					ShowResult("caption_lic_activation_failed", "description_lic_activation_failed", S("err_lic_find_license_file_because") + status.UserReason);
				}
			}
			finally
			{
				client.Dispose();
			}
		}

		#endregion
	}
}
