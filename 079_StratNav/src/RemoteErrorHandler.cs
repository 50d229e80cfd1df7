/*
 * Takes the place of the central error handler while remote error reporting is on. With the switch
 * set and a network present, errors are shown in a report form and web errors as a plain prompt;
 * every other case goes to the handler it replaced.
 */
using System;
using Evdavik;
using Evdavik.Infrastructure.Attributes;

using Evdavik.Properties;
using Evdavik.Services;
using Evdavik.Diagnostic;
using System.Net;
using System.Windows.Forms;
using Evdavik.Diagnostic.Simple;
using Evdavik.Controls;

namespace StratNav
{
#pragma warning disable CS0612 // Typ oder Element ist veraltet
    public class RemoteErrorHandler : ErrorHandler
#pragma warning restore CS0612 // Typ oder Element ist veraltet
    {
        /// <summary>
        /// Kept so that RemoteError can put it back when reporting is switched off.
        /// </summary>
        public readonly IErrorHandler OldErrorHandler;

        public RemoteErrorHandler(IErrorHandler oldhandler)
        {
            OldErrorHandler = oldhandler;
        }

        protected override void ReportErrorOverride(Exception ex)
        {
            // check if RER is enabled @ runtime
            if (RemoteError.EnableRemoteErrorReporting & SystemInformation.Network)
            {
                var result = ConsoleResult.Cancel;
                var console = _CentralServices.Console(Central.Instance);
                do
                {
                    try
                    {
                            if (ex is WebException)
                                console.Prompt(ex.Message, ConsoleCategory.Internet);
                            else // the report form shows the error and sends it with the user's comment (014 Remoting)
                                using (var form = new TypedErrorForm { Err = Remoting.CreateMessage(ex) })
                                    form.ShowDialog();
                            break;
                    }
                    catch (WebException exc)
                    {
                        // A web error raised while reporting lets the user retry; the loop repeats
                        // only on a Retry answer, and the break ends it after one pass without
                        // error.
                        result = console.Question(exc.Message, ConsoleResult.Retrying | ConsoleResult.Cancel, ConsoleCategory.Internet_WR);
                    }
                    catch (Exception) { }
                } while (result == ConsoleResult.Retry);
            }
            else
            {
                OldErrorHandler.ReportError(ex);
            }
        }

    }
}
