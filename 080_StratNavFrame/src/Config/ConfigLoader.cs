/*
 * Fills a RawKatalog from configuration files: either the single file named by ConfigOverride or,
 * when that is empty, every file of the central config stack in stack order. Rooted paths are read
 * directly and other names are first resolved through the stack. An empty stack or a missing file
 * throws InvalidOperationException before anything more is read. FirstConfigFileName reports the
 * override or the stack's first user file.
 */
using Evdavik.Services;
using Evdavik.Infrastructure;
using StratNav.Frame.Katalog;
using System;
using System.IO;
using System.Linq;

namespace StratNav.Frame.Config
{
    public class ConfigLoader
    {
        public string ConfigOverride { get; set; }

        public void Load(RawKatalog bk)
        {
            if (string.IsNullOrEmpty(ConfigOverride))
                LoadConfigStackKatalog(bk);
            else
                LoadSingleFileKatalog(bk, ConfigOverride);
        }

        protected void LoadConfigStackKatalog(RawKatalog bk)
        {
            IConfigStack cs = Evdavik.Central.Instance.ConfigStack();
            if (!cs.AllFiles.Any())
                throw new InvalidOperationException("No Dat File loaded!");
            foreach (IConfigItem cf in cs.AllFiles)
            {
                LoadSingleFileKatalog(bk, cf.FileName);
            }
        }

        protected void LoadSingleFileKatalog(RawKatalog bk, string filename)
        {
            IConfigStack cs = Evdavik.Central.Instance.ConfigStack();
            FileInfo fi;
            // A rooted name skips the stack's resolver; a bare name such as "a.dat" is turned into
            // a path by FilenameToFilePath.
            if (Path.IsPathRooted(filename)) fi = new FileInfo(filename);
            else fi = cs.FilenameToFilePath(filename);
            if (!fi.Exists)
                throw new InvalidOperationException($"File {filename} not found");
            bk.ReadXMLFiles(fi.FullName);
        }

        public string FirstConfigFileName()
        {
            if (string.IsNullOrEmpty(ConfigOverride))
                return Evdavik.Central.Instance.ConfigStack()?.UserFiles?.FirstOrDefault()?.FileName ?? string.Empty;
            else
                return ConfigOverride;
        }
    }
}
