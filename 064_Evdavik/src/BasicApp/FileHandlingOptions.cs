/*
 * Settings serialized under the XML root FileHandling that control start-up, saving and file
 * locking. They also drive a Windows Forms timer that raises FileAutoSave every AutoSave minutes.
 */
using Microsoft.VisualBasic;
using Evdavik.Nodes;
using System.Windows.Forms;

namespace Evdavik.BasicApp
{
    [System.Xml.Serialization.XmlRoot("FileHandling")]
    public class FileHandlingOptions
    {
        public delegate void FileAutoSaveEventHandler();

        public event FileAutoSaveEventHandler FileAutoSave;

        private int _autosavetime;
        public static readonly Evdavik.SettingsKey<FileHandlingOptions> DefaultSettingsName = (SettingsKey<FileHandlingOptions>)"FileHandling";

        public bool ReOpenOnStart { get; set; }
        public bool SaveOnExit { get; set; }
        public bool SaveComputedValues { get; set; }
        public bool SaveSimResults { get; set; }

        public bool LockFile { get; set; }
        public string DefaultPath { get; set; }

        public int OnStartup { get; set; }

        public string OpenTemplateFile { get; set; }

        public int OpenCopyNamingSchema { get; set; }

        public int OpenCopySaveMode { get; set; }

        public string OpenCopySaveLocation { get; set; }

        public int OpenCopySaveOverwrite { get; set; }

        public FileHandlingOptions()
        {
            SaveComputedValues = true;
            SaveSimResults = true;
            LockFile = false;
            autosavetimer = new Timer();
            if (AutoSave > 0)
            {
                autosavetimer.Interval = checked(AutoSave * 60 * 1000);
                autosavetimer.Start();
            }
            autosavetimer.Tick += autosavetimer_ellapse;
        }

        public int AutoSave
        {
            // autosave time in minutes
            get { return _autosavetime; }
            // Stopping first means zero or a negative value disables autosave, and a new positive
            // value restarts the countdown from its full interval.
            set
            {
                autosavetimer.Stop();
                _autosavetime = value;
                if (value > 0)
                {
                    // Converts minutes to milliseconds; for example, 5 gives 300000. checked
                    // throws OverflowException above 35791 minutes, after the timer has already
                    // been stopped.
                    autosavetimer.Interval = checked(_autosavetime * 60 * 1000);
                    autosavetimer.Start();
                }
            }
        }

        Timer autosavetimer { get; }

        private void autosavetimer_ellapse(object sender, System.EventArgs e)
        {
            // Forwards the tick only when a handler is subscribed.
            if (FileAutoSave != null)
                FileAutoSave();
        }
    }
}
