/*
 * Applies the Telerik Windows 11 theme application-wide, then loads this control's XAML.
 */
using Telerik.Windows.Controls;
using Telerik.Windows.Controls.ConversationalUI;

namespace ControlsApp.UserControls
{
    /// <summary>
    /// Interaktionslogik für HistogramSettingsUserControl.xaml
    /// </summary>
    public partial class HistogramSettingsUserControl
    {
        public HistogramSettingsUserControl()
        {
            // Set before InitializeComponent so the controls the XAML creates get this theme.
            StyleManager.ApplicationTheme = new Windows11Theme();
            InitializeComponent(); 
        }
    }
}
