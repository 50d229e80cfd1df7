/*
 * Builds a user control that sets the application-wide Telerik theme before loading its XAML.
 */
using Telerik.Windows.Controls;

namespace ControlsApp.UserControls
{
    /// <summary>
    /// Interaction logic for RangeSettingsUserControl.xaml
    /// </summary>
    public partial class RangeSettingsUserControl : System.Windows.Controls.UserControl
    {
        public RangeSettingsUserControl()
        {
            // Must precede InitializeComponent so XAML-built controls get this theme.
            StyleManager.ApplicationTheme = new Windows11Theme();

            InitializeComponent();
       }
    }
}
