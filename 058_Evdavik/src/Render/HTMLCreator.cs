/*
 * Writes a Report to an HTML file with PNG images beside it, lets the user pick the target through
 * a save dialog, shows the result, and removes the file and its images again. The file name comes
 * from the second constructor or from NewFile. WriteFile must run before ShowHTML does anything,
 * and DeleteFile finds image names only from the output built by the last WriteFile on this
 * instance.
 */
using System.IO;
using System.Linq;
using Evdavik.Elements.Table;

namespace Evdavik.Render
{
    /// <remarks>
    ///     This class implements the functionality to create a HTML Report.
    /// </remarks>
    public class HTMLCreator
    {
        #region Attributes

        #region Private

        private Report m_report;

        /// <summary>
        /// Set only by WriteFile and cleared by DeleteFile; ShowHTML opens the browser only while
        /// it is true.
        /// </summary>
        private bool m_created;

        private string m_filename;

        private HtmlOutput m_htmlOutput;

        #endregion

        #endregion Attributes

        #region Constructor

        public HTMLCreator(Report r)
        {
            m_report = r;
            m_created = false;
        }

        public HTMLCreator(Report r, string filename)
        {
            m_report = r;
            m_filename = filename;
            m_created = false;
        }

        #endregion

        #region Methoden

        private HtmlOutput CreateHtmlOutput()
        {
            // The image name pattern is built from the HTML name without its extension, so
            // 'report.html' gives 'report_{0}.png'.
            var localhtmlOutput = new HtmlOutput { bildnr = 0, filename_pattern = Path.GetFileNameWithoutExtension(m_filename) + "_{0}.png" };

            // Paragraphs without statements are skipped and add no line break; every other
            // paragraph gets one line break from its last statement after all of its statements
            // are rendered.
            foreach (var paragraph in m_report.Paragraphs)
                if (paragraph.Statements().Any())
                {
                    foreach (var statement in paragraph.Statements())
                        statement.CreateHTML(localhtmlOutput);
                    paragraph.Statements().Last().AddHtmlLineBreak(localhtmlOutput);
                }

            return localhtmlOutput;
        }

        public void DeleteFile()
        {
            // Images are removed only while the HTML file still exists, but the fields are reset
            // in either case.
            if (File.Exists(m_filename))
            {
                File.Delete(m_filename);
                if (m_htmlOutput != null)
                {
                    foreach (var image in m_htmlOutput.images)
                    {
                        // Images are looked up in the HTML file's directory, where WriteFile saved
                        // them.
                        var fname = Path.Combine(Path.GetDirectoryName(m_filename), image.filename);
                        if (File.Exists(fname)) File.Delete(fname);
                    }
                }
            }

            m_filename = null;
            m_htmlOutput = null;
            m_created = false;
        }

        public bool NewFile()
        {
            var dialog = new System.Windows.Forms.SaveFileDialog
            {
                Filter = "HTML-Dokument|*.html|Alle Dateien|*.*",
                FilterIndex = 0,
                Title = "HTML-Dokument speichern"
            };

            // A cancelled dialog or an empty name leaves m_filename unchanged and returns false.
            if (dialog.ShowDialog() == System.Windows.Forms.DialogResult.OK && !string.IsNullOrEmpty(dialog.FileName))
            {
                m_filename = dialog.FileName;
                return true;
            }
            return false;
        }

        public void ShowHTML()
        {
            if (m_created)
            {
                using (var html = new HTMLBrowser(m_filename))
                    html.ShowDialog();
            }
        }

        public void WriteFile()
        {
            // The output is rebuilt on each call and kept so DeleteFile can find the image names;
            // false makes the writer overwrite the file instead of appending.
            m_htmlOutput = CreateHtmlOutput();
            using (var sw = new StreamWriter(m_filename, false, System.Text.Encoding.UTF8))
            {
                sw.WriteLine("<body>");
                sw.WriteLine(m_htmlOutput.htmltext.ToString());
                sw.WriteLine("</body>");

                sw.Close();
            }
            // Each image is saved as PNG in the HTML file's directory under the name the output
            // recorded.
            foreach (var image in m_htmlOutput.images)
                image.image.Save(Path.Combine(Path.GetDirectoryName(m_filename), image.filename), System.Drawing.Imaging.ImageFormat.Png);

            m_created = true;
        }

        #endregion Methoden
    }
}
