using Evdavik.ExcImport;

namespace InsuranceImport
{
    /// <summary>
    /// Carries the user's choices from the dialog to the import.
    /// </summary>
    public class ExcelImportSettings
    {
        public string FileName { get; set; }
        public WorkSheet WorkSheet { get; set; }
        public ImportMode ImportMode { get; set; }
    }

#if OWN_IMPORTMODE // one ImportMode with 018: Evdavik.ExcImport.ImportMode (018_EvdavikExcImport/src/ImportMode.cs)
    /// <summary>
    /// Overwrite clears existing policies before adding.
    /// </summary>
    public enum ImportMode
    {
        Append,
        Overwrite
    }
#endif
}
