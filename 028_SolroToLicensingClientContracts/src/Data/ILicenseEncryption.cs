/*
 * Checks a signature against raw bytes, returning whether it matches.
 */
namespace SolroTo.Licensing.Client.Contracts.Data
{
    public interface ILicenseEncryption
    {
        bool VerifyData(byte[] data, byte[] signature);
    }
}
