/*
 * Checks license signatures against an RSA public key supplied as XML, using SHA-512.
 * Host.Integrate hands one instance to SaveLicense and ConvertToLicenseInformationViewModel.
 */
using System.Security.Cryptography;
using SolroTo.Licensing.Client.Contracts.Data;

namespace SolroTo.Licensing.Client.License
{
    public class LicenseEncryption : ILicenseEncryption
    {
        private readonly RSACryptoServiceProvider _publicKey;
        private readonly string _hashAlgorithm;

        public LicenseEncryption(string publicKey)
        {
            _publicKey = new RSACryptoServiceProvider();
            _publicKey.FromXmlString(publicKey);
            // The OID for SHA512 is resolved once here and reused by every VerifyData call.
            _hashAlgorithm = CryptoConfig.MapNameToOID(nameof(SHA512));
        }

        public bool VerifyData(byte[] data, byte[] signature)
        {
            return _publicKey.VerifyData(data, _hashAlgorithm, signature);
        }
    }
}
