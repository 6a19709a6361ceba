/*
 * Checks that CVDecisionToolFactory picks up a tool class found in a .dll placed in a folder. The
 * test copies its own assembly, which holds FolderTool, into a fresh temporary folder. It then
 * looks for that tool's CLSID among the tools returned.
 */
using System;
using System.Collections;
using System.IO;
using System.Linq;
using RenmeLix.Analysis;
using Xunit;

namespace RenmeLix.Analysis.Tests
{
	/// <summary>
	/// The tool manager finds decision tools in the .dll files of the decision tool folder.
	/// </summary>
	public class DecisionToolFactoryTests
	{
		[Fact]
		public void ToolsInAFolderAreFound()
		{
			string folder = Path.Combine(Path.GetTempPath(), "cvtools-" + Guid.NewGuid().ToString("N"));
			Directory.CreateDirectory(folder);
			try
			{
				// The test assembly itself is the .dll copied, since it holds FolderTool.
				string assembly = typeof(FolderTool).Assembly.Location;
				File.Copy(assembly, Path.Combine(folder, Path.GetFileName(assembly)));

				ICollection tools = new CVDecisionToolFactory().GetToolsInFolder(folder, false);

				// Matched by CLSID, because the found tool is a separate instance from any this
				// test creates.
				Assert.Contains(tools.Cast<ICVDecisionTool>(), t => t.CLSID == FolderTool.Id);
			}
			finally
			{
				// Runs even when the assertion fails, so no temporary folder is left behind.
				Directory.Delete(folder, true);
			}
		}
	}

	/// <summary>
	/// A decision tool as a tool part ships it, in a .dll of the tool folder.
	/// </summary>
	public class FolderTool : ICVDecisionTool
	{
		/// <summary>
		/// A fixed value, so the test can recognise this tool among those the factory returns.
		/// </summary>
		public static readonly Guid Id = new Guid("2B7E1C2A-6F0D-4C55-9E1B-0C9A61F3D4A1");
		public string Name { get { return "Folder tool"; } }
		public Guid CLSID { get { return Id; } }
		/// <summary>
		/// Apart from identity, members return fixed values; the test only needs the type to be
		/// found.
		/// </summary>
		public ecv_DecisionToolStatus Status { get { return ecv_DecisionToolStatus.Disabled; } }
		public bool Load(IDictionary settings) { return true; }
		public void Save(IDictionary settings) { }
		public bool Start(ICVAnalysis analysis, long SecretNumber) { return false; }
		public bool Start(ICVAnalysis analysis, bool moduleEnabled) { return false; }
		public void Shutdown() { }
		public string CommandID { get { return ""; } }
		public string CommandCategory { get { return ""; } }
		public bool RequiresLicense { get { return true; } }
		public int LicenseModule { get { return 0; } }
		public bool VerifySecretNumber(long iSecret) { return false; }
		public bool LoadFromTemplate(ICVAnalysis templateAnalysis) { return false; }
	}
}
