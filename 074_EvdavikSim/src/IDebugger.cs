/*
 * Contract for a debugger that exposes its debugging state, its current session and a protocol
 * message.
 */
namespace Evdavik.Sim
{
  public interface IDebugger
  {
    bool IsDebugging { get; }

    void OpenSession(string documentname);

    void CloseSession();

    IDebugSession Session { get; }

    string ProtocolMessage { get; }
  }
}
