/*
 * Server reply to an activation, holding a status and the activated licence.
 */
using Newtonsoft.Json;
using Newtonsoft.Json.Converters;

namespace SolroTo.Licensing.Client.Contracts.Data
{
    public class ActivationResponse
    {
        /// <summary>
        /// Serialized by name, e.g. "LockedLicense", not by number.
        /// </summary>
        [JsonConverter(typeof(StringEnumConverter))]
        public ActivationStatus Status { get; set; }

        public ActivatedLicense ActivatedLicense{ get; set; }
    }
}
