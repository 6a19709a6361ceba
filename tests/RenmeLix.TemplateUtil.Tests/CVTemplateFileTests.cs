using System;
using System.IO;
using Xunit;

namespace RenmeLix.TemplateUtil.Tests
{
	/// <summary>
	/// Opening a file that is not a template: CVTemplateFile refuses it with its own errors
	/// before any analysis is read (SuperTemplate.LoadTemplate and 026 open templates this way).
	/// </summary>
	public class CVTemplateFileTests : IDisposable
	{
		private readonly string _folder = Path.Combine(Path.GetTempPath(), "TemplateUtilTests_" + Guid.NewGuid().ToString("N"));

		public CVTemplateFileTests()
		{
			Directory.CreateDirectory(_folder);
		}

		public void Dispose()
		{
			Directory.Delete(_folder, true);
		}

		[Fact]
		public void OpenTemplate_MissingFile_SaysTheTemplateDoesNotExist()
		{
			ICVTemplateFile templateFile = new CVTemplateFile(null);

			Exception e = Assert.Throws<Exception>(() => templateFile.OpenTemplate(Path.Combine(_folder, "none.cvtem")));

			Assert.Equal("Template file does not exists.", e.Message);
		}

		[Fact]
		public void OpenTemplate_TextFile_IsAnInvalidTemplate()
		{
			string file = Path.Combine(_folder, "notes.cvtem");
			File.WriteAllText(file, "not a template");

			Exception e = Assert.Throws<Exception>(() => new CVTemplateFile(null).OpenTemplate(file));

			Assert.Equal("Invalid template file.", e.Message);
		}

		[Fact]
		public void OpenTemplate_HeaderNamingDataPastTheEnd_IsAnInvalidTemplate()
		{
			// A well-formed table of one object whose length runs past the end of the stream.
			MemoryStream stream = new MemoryStream();
			BinaryWriter writer = new BinaryWriter(stream);
			writer.Write(1);
			writer.Write(24L);
			writer.Write(0);
			writer.Write(1000L);
			writer.Write(new byte[10]);
			stream.Position = 0;

			Exception e = Assert.Throws<Exception>(() => new CVTemplateFile(null).OpenTemplate(stream, false));

			Assert.Equal("Invalid template file.", e.Message);
		}
	}
}
