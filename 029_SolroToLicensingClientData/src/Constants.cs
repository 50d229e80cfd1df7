/*
 * Shared values: the license file extension and the fallback version string.
 */
namespace SolroTo.Licensing.Client.Data 
{
    public static class Constants
    {
        public static string LicenseFileExtension = ".lc";
        public static readonly string VersionZero = "0.0.0.0"; 
    }
}
