/*
 * Edits a SuPData record through the public bindingSource1, whose DataSource is the SuPData type
 * until a caller assigns a record. A drop-down bound to Profile offers RenderSuPGesamt's rows, and
 * two multiline boxes are bound to the comment members.
 */
using System.Windows.Forms;

namespace norlebex.Bonitaet
{
    /// <summary>Edits SuPData through bindingSource1: business risk profile and two comments.</summary>
    public class FormSup : UserControl
    {
        public BindingSource bindingSource1 = new BindingSource { DataSource = typeof(SuPData) };

        public FormSup()
        {
            var profile = new ComboBox { Left = 160, Top = 10, Width = 200, DropDownStyle = ComboBoxStyle.DropDownList };
            profile.Items.AddRange(new RenderSuPGesamt().rows);
            profile.DataBindings.Add(new Binding("SelectedItem", bindingSource1, "Profile", true));
            Controls.Add(new Label { Text = "Business Risk Profile", Left = 10, Top = 13, Width = 150 });
            Controls.Add(profile);
            int y = 40;
            // Each pair links a SuPData member to its label. y grows by 90 so each 80-high box
            // gets its own slot: the first at 40, the second at 130.
            foreach (var (member, text) in new[] { ("KommentarAllg1", "Kommentar 1"), ("KommentarAllg2", "Kommentar 2") })
            {
                var tb = new TextBox { Left = 160, Top = y, Width = 400, Height = 80, Multiline = true };
                tb.DataBindings.Add(new Binding("Text", bindingSource1, member, true));
                Controls.Add(new Label { Text = text, Left = 10, Top = y + 3, Width = 150 });
                Controls.Add(tb);
                y += 90;
            }
        }
    }
}
