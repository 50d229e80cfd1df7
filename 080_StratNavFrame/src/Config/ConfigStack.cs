/*
 * Keeps the ordered list of configuration files to load: an optional license file followed by the
 * user files. XML serialization saves only the user list.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Xml.Serialization;
// using Evdavik.Extensions; (Prepend comes from System.Linq on net48)

namespace StratNav.Frame.Config
{
    public class ConfigStack : Evdavik.Infrastructure.IConfigStack
    {
        public ConfigStack()
        {
            UserFiles = new BindingList<ConfigItem>();
        }

        [XmlIgnore]
        public ConfigItem LicenseFile { get; set; }

        public BindingList<ConfigItem> UserFiles { get; set; }
        [XmlIgnore]
        public Func<string, FileInfo> FilenameToFilePath { get; set; }



        IEnumerable<Evdavik.Infrastructure.IConfigItem> Evdavik.Infrastructure.IConfigStack.AllFiles => AllFiles.Cast<Evdavik.Infrastructure.IConfigItem>();

        IEnumerable<Evdavik.Infrastructure.IConfigItem> Evdavik.Infrastructure.IConfigStack.UserFiles => UserFiles.Cast<Evdavik.Infrastructure.IConfigItem>();

        [XmlIgnore]
        public IEnumerable<ConfigItem> AllFiles
        {
            get
            {
                // The license file is put first, so every user file is read after it and its
                // entries stack on top of the license file's. Null items and items with an empty
                // name are skipped, so an unset license file simply drops out.
                return UserFiles.Prepend(LicenseFile).Where(x => !string.IsNullOrEmpty(x?.FileName));
            }
        }
    }
}
