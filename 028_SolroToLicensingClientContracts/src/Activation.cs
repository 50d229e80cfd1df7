/*
 * Bundles an activation request with its validity window and a Base64-encoded DAT file plus its
 * Base64 signature.
 */
using SolroTo.Licensing.Client.Contracts.Data;
using System;

namespace SolroTo.Licensing.Client.Contracts
{
    public class Activation
    {
        public ActivationRequest ActivationRequest { get; set; }
        public DateTime ValidFrom { get; set; }
        public DateTime ValidTo { get; set; }
        public string DatFileBase64 { get; set; }
        public string DatSignatureBase64 { get; set; }
    }
}
