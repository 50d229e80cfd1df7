/*
 * Builds license checks as deferred rules. Each Add method appends a Rule that pairs a boolean
 * check with the NegativeResultReason reported when it fails, and the two query methods evaluate a
 * collection. Checks capture their arguments and run only when a Rule is evaluated, so signature
 * decoding happens then.
 */
using SolroTo.Licensing.Client.Contracts.Data;
using SolroTo.Licensing.Client.License.RuleEngine;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Security.Principal;
using System.Text;

namespace SolroTo.Licensing.Client.License.Extensions
{
    public static class RuleCollectionExtensions
    {
        /// <summary>
        /// Stops at the first failing rule; an empty collection counts as valid.
        /// </summary>
        public static bool AreValid(this IEnumerable<Rule> rules)
        {
            return rules.All(r => r.IsValid());
        }

        public static bool AreInvalidForReason(this IEnumerable<Rule> rules, NegativeResultReason reason)
        {
            // True only if some rule with this reason fails; with no rule of that reason the
            // result is false.
            return !rules.Where(r => r.Reason == reason).All(r => r.IsValid());
        }

        public static void AddSignatureMustBeValidRule(this List<Rule> rules, ActivatedLicense activatedLicense, ILicenseEncryption licenseEncryption)
        {
            rules.Add(new Rule(() =>
            {
                var rawLicInfo = Encoding.UTF8.GetBytes(activatedLicense.LicenseInformation);
                // Malformed Base64 makes Convert throw FormatException when the rule runs, not
                // when it is added.
                var rawSignature = Convert.FromBase64String(activatedLicense.Signature);
                return licenseEncryption.VerifyData(rawLicInfo, rawSignature);
            }, NegativeResultReason.LicenseSignatureInvalid));
        }

        public static void AddDateMustBeValidRule(this List<Rule> rules, DateTime startsAt, DateTime endsAt, DateTime utcNow)
        {
            // Both bounds are inclusive, so a utcNow equal to endsAt still passes.
            rules.Add(new Rule(() => utcNow >= startsAt && utcNow <= endsAt, NegativeResultReason.DateIsInvalid));
        }

        public static void AddClientIdMustBeCorrectRule(this List<Rule> rules, string clientId)
        {
            rules.Add(new Rule(() => Features.GetClientId.Current() == clientId, NegativeResultReason.ClientIdIsInvalid));
        }

        public static void AddDatFileSignatureMustBeValidRule(this List<Rule> rules, string datFile, string datFileSignature, ILicenseEncryption licenseEncryption)
        {
            rules.Add(new Rule(() =>
            {
                var rawDatFile = Convert.FromBase64String(datFile);
                var rawSignature = Convert.FromBase64String(datFileSignature);
                return licenseEncryption.VerifyData(rawDatFile, rawSignature);
            }, NegativeResultReason.DatFileSignatureInvalid));
        }

        public static void AddVersionMustBeServerVersionRule(this List<Rule> rules, Version currentVersion, Version currentServerVersion)
        {
            rules.Add(new Rule(() => currentVersion == currentServerVersion, NegativeResultReason.OutdatedLicenseVersion));
        }

        public static void AddVersionMustBeLowerOrEqualProgramVersion(this List<Rule> rules, Version currentVersion, Version programVersion)
        {
            var currentVersion3Digit = new Version(currentVersion.Major, currentVersion.Minor, currentVersion.Build);
            var programVersion3Digit = new Version(programVersion.Major, programVersion.Minor, programVersion.Build);
            rules.Add(new Rule(() => currentVersion3Digit <= programVersion3Digit, NegativeResultReason.OutdatedProgramVersion));
        }
    }
}
