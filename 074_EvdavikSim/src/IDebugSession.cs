/*
 * Contract for one debug session: opening, closing, table output, parameter lookup and watch
 * lookup.
 */
namespace Evdavik.Sim
{
  public interface IDebugSession
  {
    void OpenSession(string SessionName);

    void CloseSession();

    ITableWriter CreateTable(string TableName);

    string GetParameter(string parameter);

    string[] GetWatch();
  }
}
