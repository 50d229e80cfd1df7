/*
 * Flat, display-ready row for one licence: holder and key text, days left, validation and version
 * state strings, and flags for validity, version difference and program-version inconsistency.
 * Unlike LicenseInformationViewModel it carries no dates, version objects or DAT file content,
 * only the container name.
 */
namespace SolroTo.Licensing.Client.Contracts.View
{
    public class LicenseInformationListViewModel
    {
        public string EmailAddress { get; set; }
        public string CompanyName { get; set; }
        public string LicenseTypeName { get; set; }
        public string LicenseKey { get; set; }
        public int DaysLeft { get; set; }
        public string ValidationState { get; set; }
        public string VersionDifferenceToServer { get; set; }
        public bool IsValid { get; set; }
        public string Id { get; set; }
        public string Name { get; set; }
        public string ActivationId { get; set; }
        public bool HasVersionDifference { get; set; }
        public string VersionState { get; set; }
        public string DatContainerName { get; set; }
        public bool HasProgramVersionInconsistency { get; set; }
    }
}
