using System.IO;
using System.Security;
using System.Security.Policy;
using System.Windows.Forms;

using Evdavik;
using Evdavik.Documents;
using Evdavik.BasicApp;

namespace Evdavik.BasicApp
{
  /// <summary>
  /// Reads a document from a file.
  /// Takes an IBaseStream object on which to operate.
  /// </summary>
  public interface IDocumentStreamer
  {
    /// <summary>
    /// Read a file from the stream and construct a suitable document type.
    /// </summary>
    /// <param name="str">Stream to read from.</param>
    /// <param name="crn">The streamer from which str was obtained.</param>
    /// <returns>A new document object with the correct type, or null if none could be read.</returns>
    object DoFileRead(Stream str, IBaseStream crn);
    
    /// <summary>
    /// Write the document to a stream.
    /// </summary>
    /// <param name="Document">The document object to write.</param>
    /// <param name="str">The stream to write into.</param>
    /// <param name="filename">The name to record (if appropriate).</param>
    void DoFileWrite(object Document, Stream str, string filename);
    
    /// <summary>
    /// Create a new empty document, without reading it from a file.
    /// </summary>
    /// <returns>An empty document object.</returns>
    object DoFileNew();
  }
}
