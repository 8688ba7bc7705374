namespace CynoDor.Shared.Error
{
	/// <summary>
	///  Gives the folder the logs (protocol, debug) are written to.
	/// </summary>
	public interface ILogger
	{
		string LogPath { get; }
	}
}
