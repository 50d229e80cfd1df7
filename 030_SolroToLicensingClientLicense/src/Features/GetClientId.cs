using System.Security.Principal;

namespace SolroTo.Licensing.Client.License.Features
{
    public class GetClientId
    {
        public static GetClientId Create()
        {
            return new GetClientId();
        }

        public void Integrate()
        {
            FlowEntryPoints.GetClientId = ExecuteFeature;
        }

        /// <summary>
        /// Current Windows user's SID as text. User can be null, so this may return null.
        /// </summary>
        private string ExecuteFeature()
        {
            return Current();
        }

        /// <summary>
        /// The SID, also used by the client id rule. Mono has no SIDs (User throws
        /// NotImplementedException there), so it falls back to the user name.
        /// </summary>
        public static string Current()
        {
            var identity = WindowsIdentity.GetCurrent();
            try
            {
                var clientId = identity.User;
                return clientId?.ToString();
            }
            catch (System.NotImplementedException)
            {
                return identity.Name;
            }
        }
    }
}
