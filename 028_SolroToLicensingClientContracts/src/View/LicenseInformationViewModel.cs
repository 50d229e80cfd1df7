/*
 * View of one licence: the LicenseInformation fields plus parsed versions and status flags.
 * TypeMappingsViewModel fills Version by parsing the source text and sets CurrentServerVersion
 * equal to it.
 */
using System;

namespace SolroTo.Licensing.Client.Contracts.View
{
    public class LicenseInformationViewModel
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
        public string DatFile { get; set; }
        public string DatFileSignature { get; set; }
        public string DatFileName { get; set; }
        public string DatContainerName { get; set; }
        public string LicenseTypeName { get; set; }
        public Version Version { get; set; }
        /// <summary>
        /// Equal to Version right after mapping; any difference comes from a later assignment.
        /// </summary>
        public Version CurrentServerVersion { get; set; }
        /// <summary>
        /// IsValid, the two version flags and ActivationWasDeleted have no LicenseInformation
        /// counterpart, so the map leaves them false.
        /// </summary>
        public bool IsValid { get; set; }
        public bool HasServerLicenseVersionDifference { get; set; }
        public bool HasProgramVersionInconsistency { get; set; }
        public string ActivatedAt { get; set; }
        public string ActivationId { get; set; }
        public bool ActivationWasDeleted { get; set; }
    }
}
