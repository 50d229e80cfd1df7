/*
 * Text prompt window that shows the given name already selected so typing replaces it, and keeps
 * the caller's index in Index; OK stores the edited text in Text, while Cancel or closing the
 * window keeps the original name.
 */
using System.Windows;
using Telerik.Windows.Controls;

namespace ControlsApp.UserControls
{
    public partial class PropertySetInputUserControl : Window
    {
        public string Text = "";
        public int Index = -1;

        public PropertySetInputUserControl(string name, int index)
        {
            StyleManager.ApplicationTheme = new Windows11Theme();
            InitializeComponent();
            textBox.Text = name;
            textBox.SelectAll();
            // Set from name so Text still holds the unchanged name if the window closes without
            // OK.
            Text = name;
            Index = index;
        }

        private void okButton_Click(object sender, RoutedEventArgs e)
        {
            Text = textBox.Text;
            this.Close();
        }

        private void cancelButton_Click(object sender, RoutedEventArgs e)
        {
            this.Close();
        }
    }
}
