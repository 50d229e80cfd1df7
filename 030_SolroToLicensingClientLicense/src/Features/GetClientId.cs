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
            var clientId = WindowsIdentity.GetCurrent().User;
            return clientId?.ToString();
        }
    }
}
