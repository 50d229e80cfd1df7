/*
 * Copies Risiko entries from other saved documents into a target Risikoinventar. CmdRisikoImport
 * lets the user choose one or more files and a set of ImportFilterFlags, opens each file through
 * its FileType stream and passes it to ImportFileRead. That method parses the stream with the
 * injected DocumentStreamer, filters the document's entries by Relevanz and by whether they have
 * Schaeden, tags each kept title with the source firma and bulk-adds them to m_inv. Counts are
 * summed over files and shown in a message box; a failing file is reported and the loop goes on.
 */
using teldarel.data;
using Evdavik;
using Evdavik.BasicApp;
using Evdavik.Basics;
using Evdavik.Documents;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using norlebex.Risiken;

using Evdavik.Services;
using Evdavik.Controls;

using norlebex;
using Evdavik.Collections;
using RisikoInventar = norlebex.Risiken.RisikoInventar;

namespace StratNav.Import
{
    public class ImportRisiken
    {
        protected readonly Evdavik.BasicApp.DocumentStreamer m_DocumentStreamer;
        protected readonly Risikoinventar m_inv;

        public ImportRisiken(Evdavik.BasicApp.DocumentStreamer ds, Risikoinventar inv)
        {
            m_DocumentStreamer = ds ?? throw new ArgumentNullException();
            m_inv = inv ?? throw new ArgumentNullException();
        }

        public void CmdRisikoImport()
        {
            OpenFileDialog ofd = new OpenFileDialog() { Multiselect = true };
            var dh = Evdavik.Central.Instance.Get<Evdavik.BasicApp.DocumentHandler>(NavBase.Program.DocumentHandlerKey);

            using (ofd)
            if (dh.FileOpenDialog(ofd) && !string.IsNullOrEmpty(ofd.FileName))
            {
                IBaseStream crn = null; // just for catching in catch!
                // The filter dialog starts with every flag set; closing it without OK imports
                // nothing and shows no message.
                using (RisikoInventar.ImportFilter form = new RisikoInventar.ImportFilter() { Flags = RisikoInventar.ImportFilterFlags.All })
                if (form.ShowDialog() == DialogResult.OK)
                {
                    int count = 0;
                    // Only the exact None value stops here; other selections go on and may still
                    // import zero entries.
                    if (form.Flags == RisikoInventar.ImportFilterFlags.None)
                    {
                        Evdavik.Services._CentralServices.LocaleConsole(Evdavik.Central.Instance).Prompt("This filter selection will not import anything", Evdavik.ConsoleCategory.Warning);
                        return;
                    }
                    else
                    {
                        // The open document's name is compared case-insensitively with each chosen
                        // path; a match returns from the whole command, so remaining files are
                        // skipped and no count is shown.
                        var csd = NavBase.Program.CurrentDocumentName;
                        foreach (var s in ofd.FileNames)
                        {
                            try
                            {
                                if (csd != null && string.Equals(csd,s,StringComparison.OrdinalIgnoreCase))
                                {
                                    Evdavik.Services._CentralServices.LocaleConsole(Evdavik.Central.Instance).Prompt("FileAlreadyOpen", Evdavik.ConsoleCategory.Warning);
                                    return;
                                }
                                crn = null;
                                // FilterIndex is 1-based, hence the -1; a missing or
                                // GenericFileType entry falls back to a lookup from the path.
                                FileType ft = dh.FileTypes(true)[ofd.FilterIndex - 1];
                                if (ft == null || ft is GenericFileType)
                                    ft = dh.FindFileType(s);

                                // The stream from Open(false) goes to ImportFileRead; Close(true)
                                // runs on success and in each catch when the stream exists, which
                                // is why crn is reset per file.
                                crn = ft.CreateStream(s, true, System.IO.FileMode.Open);
                                count += ImportFileRead(crn.Open(false), crn, form.Flags);
                                crn.Close(true);
                            }
                            catch (System.IO.IOException ioe)
                            {
                                // IOExceptions are wrapped as a file-related user error, other
                                // failures in an IOException naming the file; count keeps what
                                // earlier files added.
                                Evdavik.Services._CentralServices.ErrorHandler(Evdavik.Central.Instance).ReportError(new LocalUserUIException(new Evdavik.FileRelatedException(ioe, s)));
                                if (crn != null)
                                    crn.Close(true);
                            }
                            catch (Exception e)
                            {
                                Evdavik.Services._CentralServices.ErrorHandler(Evdavik.Central.Instance).ReportError(new System.IO.IOException("Lesefehler in Datei " + s, e));
                                if (crn != null)
                                    crn.Close(true);
                            }
                        }

                        System.Windows.Forms.MessageBox.Show(String.Format("{0} Risiken importiert", count));
                    }
                }
            }
        }

        /// <summary>
        /// Returns how many entries one stream added to m_inv; a null document gives 0.
        /// </summary>
        protected int ImportFileRead(System.IO.Stream str, IBaseStream crn, RisikoInventar.ImportFilterFlags flags)
        {
            List<Risiko> ll = new List<Risiko>();
            IDocument r = (IDocument)m_DocumentStreamer.DoFileRead(str, crn); // Eigentliche Einlese-Funktion
            if (r != null)
            {
                var firma = r.Get<Allgemeines>(UP.Allgemeines).firma;
                foreach (var t in r.Risikoinventar().Risiken)
                {
                    // ClearKatalog runs on every entry, also those the filter skips.
                    t.ClearKatalog();
                    // With All set nothing is filtered. Otherwise an entry with Relevanz 3 is kept
                    // only if Relevanz3 is set and, depending on HatSchaeden, WithSchaden or
                    // WithoutSchaden; Relevanz values outside 1 to 5 pass the Relevanz check.
                    if (flags != RisikoInventar.ImportFilterFlags.All)
                    {
                        switch (t.Relevanz.Value)
                        {
                            case 1:
                                if (!flags.HasFlag(RisikoInventar.ImportFilterFlags.Relevanz1))
                                    continue;
                                break;
                            case 2:
                                if (!flags.HasFlag(RisikoInventar.ImportFilterFlags.Relevanz2))
                                    continue;
                                break;
                            case 3:
                                if (!flags.HasFlag(RisikoInventar.ImportFilterFlags.Relevanz3))
                                    continue;
                                break;
                            case 4:
                                if (!flags.HasFlag(RisikoInventar.ImportFilterFlags.Relevanz4))
                                    continue;
                                break;
                            case 5:
                                if (!flags.HasFlag(RisikoInventar.ImportFilterFlags.Relevanz5))
                                    continue;
                                break;
                        }
                        if (t.HatSchaeden())
                        {
                            if (!flags.HasFlag(RisikoInventar.ImportFilterFlags.WithSchaden))
                                continue;
                        }
                        else
                        {
                            if (!flags.HasFlag(RisikoInventar.ImportFilterFlags.WithoutSchaden))
                                continue;

                        }
                    }
                    // For example, title "X" from firma "Y" becomes "X [Y]".
                    t.titel += " [" + firma + "]";//Provenienz anhängen
                    ll.Add(t);
                }
                // All kept entries of one file go in with a single AddBulk call.
                m_inv.AddBulk(ll);
            }
            return ll.Count;
        }
    }
}
