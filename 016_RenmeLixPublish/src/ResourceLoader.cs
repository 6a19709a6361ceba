using System;
using System.Drawing;
using System.IO;
using System.Reflection;
using RenmeLix.Utility;

namespace RenmeLix.Publish
{
	/// <summary>
	/// Loads the images embedded in an assembly under a resource base name
	/// ("RenmeLix.Publish.Resources.Publish-16.gif"). The publisher's images are not shipped with the
	/// source, so a missing one comes back as CVResourceLoader's blank placeholder.
	/// </summary>
	internal class ResourceLoader
	{
		private readonly Assembly _assembly;
		private readonly string _baseName;

		public ResourceLoader(Assembly assembly, string baseName)
		{
			_assembly = assembly;
			_baseName = baseName;
		}

		public Bitmap LoadBitmap(string name)
		{
			Stream stream = _assembly.GetManifestResourceStream(_baseName + "." + name);
			if (stream == null)
			{
				return CVResourceLoader.LoadBitmap(name);
			}
			return new Bitmap(stream);
		}
	}
}
