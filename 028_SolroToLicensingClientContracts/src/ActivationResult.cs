/*
 * Pairs an activation's outcome status with the licence details shown to the user.
 */
using SolroTo.Licensing.Client.Contracts.View;

namespace SolroTo.Licensing.Client.Contracts
{
    public class ActivationResult
    {
        public ActivationStatus ActivationStatus { get; set; }
        public LicenseInformationViewModel LicenseInformation { get; set; }
    }
}
