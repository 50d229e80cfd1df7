/*
 * Config files as a stack: all files, the user's files, and a mapper from file name to FileInfo.
 */
using System;
using System.Collections.Generic;
using System.IO;

namespace Evdavik.Infrastructure {
  public interface IConfigItem {
    string FileName { get; }
  }

  public interface IConfigStack {
    IEnumerable<IConfigItem> AllFiles { get; }
    IEnumerable<IConfigItem> UserFiles { get; }
    Func<string, FileInfo> FilenameToFilePath { get; }
  }
}
