/*
 * An XML file with a content type, key and name that opens a TextReader.
 */
using System.IO;

namespace Evdavik.Framework.XmlCnv {

  public interface IXmlFileStream {
    string Contenttype { get; }
    string Key { get; }
    string Xmlfilename { get; }
    TextReader CreateReader();
  }
}
