// Part of the stand-in for Hazus-MH (not part of this project): "HazusServer.exe <data folder> [port]" registers the
// install (HazusSetup) and serves the folder's databases on 127.0.0.1 until Enter is pressed, then takes the install out again.
using System;

namespace Hazus
{
	internal static class Program
	{
		private static void Main(string[] args)
		{
			using (HazusSqlServer server = new HazusSqlServer(args[0]))
			{
				server.Start(args.Length > 1 ? int.Parse(args[1]) : 0);
				HazusSetup.Install(args[0], "127.0.0.1," + server.Port, "hazus", "hazus");
				Console.WriteLine("Hazus SQL Server stand-in on 127.0.0.1," + server.Port);
				Console.ReadLine();
				HazusSetup.Uninstall();
			}
		}
	}
}
