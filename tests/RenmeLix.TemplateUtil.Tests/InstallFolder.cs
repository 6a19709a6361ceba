using System;
using System.IO;
using Microsoft.Win32;

namespace RenmeLix.TemplateUtil.Tests
{
	/// <summary>
	/// What the setup program leaves on a machine and an analysis reads when it loads: the data,
	/// install and template folders in the registry (HKLM\SOFTWARE\RenmeLix), pointed at a temp
	/// folder while a test runs and put back afterwards.
	/// </summary>
	internal sealed class InstallFolder : IDisposable
	{
		private const string DataKey = @"SOFTWARE\RenmeLix";
		private const string ProductKey = RenmeLix.Utility.CVInfo.S360RegProductKey;
		private readonly object _oldData, _oldInstall, _oldTemplate;
		public readonly string Path = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "TemplateUtilTests_" + Guid.NewGuid().ToString("N"));

		public InstallFolder()
		{
			Directory.CreateDirectory(System.IO.Path.Combine(Path, "DecisionTools"));
			using (RegistryKey data = Registry.LocalMachine.CreateSubKey(DataKey))
			{
				_oldData = data.GetValue("dataDir");
				data.SetValue("dataDir", Path);
			}
			using (RegistryKey product = Registry.LocalMachine.CreateSubKey(ProductKey))
			{
				_oldInstall = product.GetValue("installDir");
				_oldTemplate = product.GetValue("TemplateDir");
				product.SetValue("installDir", Path);
				product.SetValue("TemplateDir", Path);
			}
		}

		public void Dispose()
		{
			using (RegistryKey data = Registry.LocalMachine.CreateSubKey(DataKey))
				Restore(data, "dataDir", _oldData);
			using (RegistryKey product = Registry.LocalMachine.CreateSubKey(ProductKey))
			{
				Restore(product, "installDir", _oldInstall);
				Restore(product, "TemplateDir", _oldTemplate);
			}
			Directory.Delete(Path, true);
		}

		private static void Restore(RegistryKey key, string name, object value)
		{
			if (value == null)
				key.DeleteValue(name, false);
			else
				key.SetValue(name, value);
		}
	}
}
