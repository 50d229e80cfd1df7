/*
 * Contract for table output with a header, content rows, loop advance, opening and closing; the
 * extended form closes with a simulation context.
 */
using System.IO;

namespace Evdavik.Sim
{
  public interface ITableWriter
  {
    void WriteHeader(object[] items);

    void WriteContent(object[] items);

    void NextLoop();

    void Close();

    void Open();

    void Open(Stream stream);
  }

  public interface ITableWriterExtended : ITableWriter
  {
    void Close(SimulationContext context);
  }

}
