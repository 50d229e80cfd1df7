/*
 * Shared values for where license files are stored and how many days before expiry
 * LicenseManager.ShowDurationWarning warns.
 */
namespace SolroTo.Licensing.Client.License
{
    public static class Constants
    {
        public static readonly string LicenseStoragePath = "\\License\\";
        public static readonly string DatFileExtension = "dat";
        public static readonly double WarningDaysTillInvalidLicense = 10;
    }
}
