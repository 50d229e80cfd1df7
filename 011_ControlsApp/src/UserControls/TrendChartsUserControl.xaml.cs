using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using ControlsApp.Models;
using ControlsApp.ViewModel;
using FontAwesome.WPF;
using Telerik.Windows.Controls;
using Telerik.Windows.Controls.TreeView;
using Evdavik.Framework.Simulation;
using Telerik.Windows.Documents.Fixed.Model;
using Telerik.Windows.Documents.Fixed.FormatProviders.Pdf;
using Telerik.Windows.Documents.Fixed.Model.Editing;
using Telerik.Windows.Documents.Fixed.Model.ColorSpaces;
using System.IO;
using Telerik.Windows.Documents.Fixed.Model.Editing.Flow;
using Microsoft.Win32;
using System.Windows.Media.Imaging;
using Telerik.Windows.Documents.Fixed.Model.Fonts;

namespace ControlsApp.UserControls
{
    /// <summary>
    /// Interaktionslogik für TrendChartsUserControl.xaml
    /// </summary>
    public partial class TrendChartsUserControl : UserControl
    {
        /// <summary>
        /// Hosts the trend charts: the expander holds the pickers, the scroll viewer holds the
        /// charts, and the two buttons write those charts to a one-page PDF or to the clipboard as
        /// a PNG.
        /// </summary>
        public TrendChartsUserControl()
        {
            // Sets the Telerik theme for the whole application, so it must run before
            // InitializeComponent for this control's own Telerik parts to pick it up.
            StyleManager.ApplicationTheme = new Windows11Theme();
            InitializeComponent();
        }

        TrendChartsViewModel ctx;

        private void exportButton_Click(object sender, RoutedEventArgs e)
        {
            // Create SaveFileDialog
            Microsoft.Win32.SaveFileDialog dlg = new Microsoft.Win32.SaveFileDialog();

            string pdfpath = "";
            string filepath = @"\ExportedChart.png";

            // Set filter for file extension and default file extension
            try
            {
                dlg.FileName = "";
                dlg.DefaultExt = ".pdf";
                dlg.Filter = "PDF Documents (.pdf)|*.pdf";

                Nullable<bool> result = dlg.ShowDialog();
                if (result == true)
                {
                    // The PNG goes to a new temporary file, so no file in the chosen folder is
                    // overwritten or deleted.
                    filepath = System.IO.Path.GetTempFileName();
                    pdfpath = dlg.FileName;
                    // The dialog filter only allows .pdf, so the PNG path and the PDF path never
                    // collide.
                    ExportChartView(pdfpath, filepath);
                }
            }

            catch (Exception ex)
            {
            }

        }

        private void ExportChartView(string pdfFilePath, string imageFile)
        {
            try
            {
                // OpenOrCreate does not truncate an existing file, so a longer old file would keep
                // its tail bytes after the new PNG.
                using (Stream stream = File.Open(imageFile, FileMode.OpenOrCreate))
                {
                    // convert UserControl into png file
                    var content = this.trendChartsControl.Background;
                    // The background is set to white for the snapshot only and put back
                    // afterwards, so transparent areas come out white and not black.
                    this.trendChartsControl.Background = Brushes.White;
                    try
                    {
                    var element = this.trendChartsControl.Content as UIElement;
                    // RenderSize is zero before the content has been laid out, and a zero width or
                    // height makes the RenderTargetBitmap constructor throw, which the outer catch
                    // then reports.
                    Size size = element.RenderSize;

                    // At 96 DPI one device-independent unit is one pixel, so an 800 by 600 chart
                    // area gives an 800 by 600 pixel PNG.
                    RenderTargetBitmap target = new RenderTargetBitmap((int)size.Width, (int)size.Height, 96, 96, System.Windows.Media.PixelFormats.Pbgra32);
                    element.Measure(size);
                    element.Arrange(new Rect(size));
                    target.Render(element);
                    PngBitmapEncoder pngImage = new PngBitmapEncoder();
                    pngImage.Frames.Add(BitmapFrame.Create(target));
                    pngImage.Save(stream);
                    }
                    finally
                    {
                        this.trendChartsControl.Background = content;
                    }

                    // export png file to pdf

                    RadFixedDocument document = new RadFixedDocument();
                    RadFixedPage page = document.Pages.AddPage();

                    FixedContentEditor editor = new FixedContentEditor(page);
                    editor.GraphicProperties.FillColor = new RgbColor(255, 255, 255);
                    // The white frame is inset 10 points from the top-left corner of the page; on
                    // a 595 by 842 point page it is 565 wide and 817 high.
                    editor.DrawRectangle(new System.Windows.Rect(10, 10, page.Size.Width - 30, page.Size.Height - 25));

                    Block block = new Block();
                    block.HorizontalAlignment = Telerik.Windows.Documents.Fixed.Model.Editing.Flow.HorizontalAlignment.Center;
                    block.InsertLineBreak();
                    block.InsertText(new System.Windows.Media.FontFamily("Arial"), System.Windows.FontStyles.Normal, System.Windows.FontWeights.Bold, "Trend Charts");
                    block.InsertLineBreak();
                    block.LeftIndent = 15;
                    // The image reuses the stream the PNG was just written to, so it is rewound to
                    // the start of the data before the block reads it.
                    stream.Position = 0;
                    block.InsertImage(stream, page.Size.Width - 40, page.Size.Height - 60);

                    editor.DrawBlock(block);

                    PdfFormatProvider provider = new PdfFormatProvider();
                    using (Stream output = File.Create(pdfFilePath))
                    {
                        provider.Export(document, output);
                        // The success message appears only after Export returns, so a failed
                        // export shows the error from the catch below instead.
                        System.Windows.MessageBox.Show("File exported successfully !", "PDF Export");
                    }
                }

                // remove png file
                try
                {
                    // The PNG is deleted here once the PDF has been written; if anything above
                    // throws, this step is skipped and the catch below removes the PNG.
                    if (File.Exists(imageFile))
                    {
                        File.Delete(imageFile);
                    }
                }

                catch (Exception ex)
                {    // do nothing
                }

            }

            catch (Exception ex)
            {
                System.Windows.MessageBox.Show(ex.Message, "PDF Export");
                try
                {
                    if (File.Exists(imageFile))
                    {
                        File.Delete(imageFile);
                    }
                }
                catch (Exception)
                {    // do nothing
                }
            }
        }



        private void linkCopyClipboard_Click(object sender, RoutedEventArgs e)
        {
            // GetTempFileName creates an empty file with a unique name, so several copies in a row
            // do not interfere with each other.
            string filePath = Path.GetTempFileName();
            var content = this.trendChartsControl.Background;
            // convert UserControl into png file and copy to clipboard
            try
            {
                // White is set only for the snapshot; if anything before the restore inside the
                // using block throws, the catch below puts the background back.
                trendChartsControl.Background = Brushes.White;
                var element = this.trendChartsControl.Content as UIElement;
                Size size = element.RenderSize;

                RenderTargetBitmap target = new RenderTargetBitmap((int)size.Width, (int)size.Height, 96, 96, System.Windows.Media.PixelFormats.Pbgra32);
                element.Measure(size);
                element.Arrange(new Rect(size));
                target.Render(element);
                PngBitmapEncoder pngImage = new PngBitmapEncoder();
                pngImage.Frames.Add(BitmapFrame.Create(target));

                using (System.IO.Stream fs = File.Create(filePath))
                {
                    pngImage.Save(fs);
                    // The second argument asks the clipboard to keep the data after the
                    // application exits.
                    System.Windows.Clipboard.SetDataObject(new DataObject("PNG", fs), true);
                    this.trendChartsControl.Background = content;
                }

                // remove png file
                try
                {
                    if (File.Exists(filePath))
                    {
                        File.Delete(filePath);
                    }

                }

                catch (Exception ex)
                {    // do nothing 
                }
            }

            catch (Exception ex)
            {
                this.trendChartsControl.Background = content;
                System.Windows.MessageBox.Show(ex.Message, "Copy to Clipboard");
            }
        }

        /// <summary>
        /// Handles both Expanded and Collapsed so the column always goes back to sizing itself to
        /// the expander's current width.
        /// </summary>
        private void radExpander_ResetWidthToAuto(object sender, RadRoutedEventArgs e)
        {
            // Setting Auto again drops any fixed width the column holds, so it shrinks when
            // collapsed and grows when expanded.
            expanderColumn.Width = new GridLength(1, GridUnitType.Auto);
        }
    }
}
