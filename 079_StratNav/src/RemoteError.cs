/*
 * Supplies the current document, its name, the proxy and the user data for remote error messages.
 * It also holds the switch that puts RemoteErrorHandler in front of the central error handler or
 * takes it out again.
 */
using System.IO;
using System.Linq;
using Evdavik;
using Evdavik.BasicApp;
using Evdavik.Diagnostic;
using Evdavik.Documents;
using Evdavik.Properties;
using Evdavik.Services;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Aggr;
using Evdavik.Diagnostic.Simple;

using System.Net;

namespace StratNav
{
    public class RemoteError : IMessageCallback
    {
        [ExternalSwitch("Online Error Report", Category = "Application", ExplicitFullName = "teldarel.kmu.RemoteError.EnableRemoteErrorReporting")]
        public static bool EnableRemoteErrorReporting { get => m_RER; set {
                // Only a real change acts, so repeated sets do nothing; enabling wraps whatever
                // handler is current, and disabling restores the wrapped one only if the current
                // handler is still a RemoteErrorHandler.
                if (value != m_RER)
                {
                    m_RER = value;
                    // RemoteErrorHandler aktivieren
                    if (value)
                    {
                        var rer = new RemoteErrorHandler(_CentralServices.ErrorHandler(Central.Instance));
                        Central.Instance.Set<IErrorHandler>(Sole.ErrorHandler, rer);
                    }
                    else
                    {
                        var olders = _CentralServices.ErrorHandler(Central.Instance) as RemoteErrorHandler;
                        if (olders != null)
                            Central.Instance.Set<IErrorHandler>(Sole.ErrorHandler, olders.OldErrorHandler);
                    }
                }
            }
        }
        protected static bool m_RER = false;
        #region IMessageCallback Member
        public MemoryStream GetDocumentStream()
        {
            var documentStreamer = Central.Instance.Get(NavBase.Program.DocumentStreamerKey);
            // The document is written into a new MemoryStream, which is handed to the caller.
            var ms = new MemoryStream();
            documentStreamer.DoFileWrite(NavBase.Program.CurrentDocument, ms, NavBase.Program.CurrentDocumentName);
            return ms;
        }

        public string GetFilename()
        {
            return NavBase.Program.CurrentDocumentName;
        }

        public IWebProxy GetProxy()
        {
            var settings = _CentralServices.Settings(Central.Instance);
            // The proxy comes from the settings stored under the name Proxy.
            var proxy = settings.Get<ProxySettings>("Proxy");
            return proxy.WebProxy;
        }

        public void SetupMessage(ErrorMessage err)
        {
            err.app.application = NavBase.Program.AppName;
            err.app.productid = NavBase.Program.Updatecode;
            var setup = _CentralServices.Settings(Central.Instance).Get<Setupoptions>(RIKOProgram.SetupSettings);
            if (setup != null)
            {
                // Each element of ProductID1 becomes two uppercase hex digits, so 10 and 255 give
                // "0AFF"; without setup options both fields are left as they are.
                err.UserLicense = string.Join(string.Empty, setup.ProductID1.Select(x => x.ToString("X2")));
                err.UserName = setup.UserName;
            }
        }

        #endregion
    }
}
