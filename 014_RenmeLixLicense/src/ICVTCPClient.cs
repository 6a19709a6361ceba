using RenmeLix.License;

namespace COMExtensions
{
	/// <summary>
	/// A TCP connection that sends and receives length-prefixed, encrypted NetMessage frames.
	/// </summary>
	public interface ICVTCPClient
	{
		bool CheckConnection();
		void Disconnect();
		bool Reconnect();
		void Send(NetMessage msg);
		NetMessage ReceiveMessage();
	}
}
