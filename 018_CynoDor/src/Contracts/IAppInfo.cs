/*
 * Read-only facts about the running application, its user, machine and session.
 */
namespace CynoDor.Contracts
{
  public interface IAppInfo
  {
    string AppName { get; }
    string AppVersion { get;}
    string LogPath { get; }
    string ComputerName { get; }
    string UserName { get; }
    string SessionId { get; }
  }
}
