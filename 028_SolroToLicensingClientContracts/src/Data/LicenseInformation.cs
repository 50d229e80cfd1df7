/*
 * Full licence record: identity, holder details, validity dates, key, DAT file with signature and
 * storage names, type, and activation details, mapped into LicenseInformationViewModel.
 */
using System;

namespace SolroTo.Licensing.Client.Contracts.Data
{
    public class LicenseInformation
    {
        public string Id { get; set; }
        public string ClientId { get; set; }
        public DateTime StartsAt { get; set; }
        public DateTime EndsAt { get; set; }
        public string CompanyName { get; set; }
        public string Name { get; set; }
        public DateTime IssuedAt { get; set; }
        public string EmailAddress { get; set; }
        public string LicenseKey { get; set; }
        /// <summary>
        /// Kept as text; the view-model mapping runs Version.Parse on it, so it must be a valid
        /// version string.
        /// </summary>
        public string Version { get; set; }
        public string DatFile { get; set; }
        public string DatFileSignature { get; set; }
        public string DatFileName { get; set; }
        public string DatContainerName { get; set; }
        public string LicenseTypeName { get; set; }
        public string ActivatedAt { get; set; }
        public string ActivationId { get; set; }
    }
}
