/*
 * Builds ValidationStatus values straight from a result code and optional text, then checks what
 * the class derives from them: validity, title, message, user message, whether support is to be
 * called, and the expiry sentence set by SetLicenseDetails. Only LicenseTestScope.S is used, to
 * fetch expected texts; no wizard or server takes part.
 */
using System;
using RenmeLix.Analysis;
using RenmeLix.License;
using Xunit;

namespace RenmeLix.License.Tests
{
	/// <summary>
	/// Licence result codes mapped to validity, titles and messages (ValidationStatus).
	/// </summary>
	public class StatusCodeTests
	{
		private static string S(string name)
		{
			return LicenseTestScope.S(name);
		}

		[Fact]
		public void ValidationStatus_MapsResultCodes()
		{
			// The result code is the second argument. Code 1 is valid and gives an empty
			// EnabledMessage.
			ValidationStatus valid = new ValidationStatus(0, 1);
			Assert.True(valid.IsValid);
			Assert.Equal("", valid.EnabledMessage);

			// Code 2 is still valid but carries the trial-warning title and keeps the passed text
			// as its Message.
			ValidationStatus trial = new ValidationStatus(0, 2, "Trial ends soon");
			Assert.True(trial.IsValid);
			Assert.Equal(S("str_lic_trial_warning_title"), trial.Title);
			Assert.Equal("Trial ends soon", trial.Message);

			// For code 108 the passed server text is replaced by the refused message. UserMessage
			// puts the not-enabled line first, then Environment.NewLine, then that message.
			ValidationStatus refused = new ValidationStatus(0, 108, "server text");
			Assert.False(refused.IsValid);
			Assert.Equal(S("err_lic_server_title"), refused.Title);
			Assert.Equal(S("err_lic_server_refused"), refused.Message);
			Assert.Equal(S("err_lic_extension_not_enabled") + Environment.NewLine + S("err_lic_server_refused"), refused.UserMessage);
			Assert.True(refused.CallSupport);

			ValidationStatus expired = new ValidationStatus(0, 9203);
			Assert.False(expired.IsValid);
			Assert.Equal(S("err_lic_expiration_message"), expired.Message);
			Assert.False(expired.CallSupport);

			ValidationStatus parameters = new ValidationStatus(0, 5005);
			// Only the start is checked: the invalid-parameters text, a new line, then Unknown.
			Assert.StartsWith(S("err_lic_invalid_parameters") + Environment.NewLine + "Unknown", parameters.Message);

			// a library code without its own case takes the library's text; a server code above 200 the server's
			Assert.Equal("Cannot open file.", new ValidationStatus(0, (int)ecv_LicenseResult.ERR_CANNOT_OPEN_FILE).Message);
			Assert.Equal("seats taken", new ValidationStatus(0, 4242, "seats taken").Message);
			// Without passed text, an uncased code such as 4242 leaves Message empty.
			Assert.Equal("", new ValidationStatus(0, 4242).Message);

			// A status built from a Guid alone has no result: ResultCode is -1 and it is invalid.
			ValidationStatus unchecked_ = new ValidationStatus(Guid.NewGuid());
			Assert.False(unchecked_.IsValid);
			Assert.Equal(-1, unchecked_.ResultCode);
		}

		[Fact]
		public void ValidationStatus_DescribesExpiration()
		{
			ValidationStatus status = new ValidationStatus(0, 1);

			// 5 days remaining on a time-limited licence gives a count in days.
			status.SetLicenseDetails(ecv_LicenseDuration.TimeLimited, "5.0", 5, 1);
			Assert.Equal("Your license expires in 5 days.", status.ExpirationInformation);

			// Minus 1 on a subscription is worded as support expired 1 day ago, in the singular.
			status.SetLicenseDetails(ecv_LicenseDuration.Subscription, "5.0", -1, 1);
			Assert.Equal("Your technical support expired 1 day ago.", status.ExpirationInformation);

			// A non-expiring licence reports the version string instead of a day count.
			status.SetLicenseDetails(ecv_LicenseDuration.FullNonExpiring, "5.0", 0, 1);
			Assert.Equal("Your license is valid for version 5.0.", status.ExpirationInformation);
		}
	}
}
