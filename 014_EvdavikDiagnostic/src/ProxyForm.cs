/*
 * Edits a ProxySettings object in a fixed-size dialog. Assigning Settings copies its fields into
 * the controls, and OK copies the controls back into that same object through Store, so the
 * caller's object holds the edits once the dialog closes with OK. Cancel closes without Store and
 * leaves the object unchanged.
 */
namespace Evdavik.Diagnostic
{
	using System;
	using System.Windows.Forms;

	/// <summary>
	/// Dialog for the proxy settings; OK writes the entries back into Settings.
	/// </summary>
	public class ProxyForm : Form
	{
		public readonly RadioButton rbSystem = new RadioButton { Text = "System proxy", Left = 10, Top = 10, Width = 260 };
		public readonly RadioButton rbDirect = new RadioButton { Text = "No proxy", Left = 10, Top = 35, Width = 260 };
		public readonly RadioButton rbManual = new RadioButton { Text = "Proxy:", Left = 10, Top = 60, Width = 70 };
		public readonly TextBox tbAddress = new TextBox { Left = 85, Top = 60, Width = 150 };
		/// <summary>
		/// Maximum 65535 limits the box to the TCP port range, with the default Minimum of 0 as the
		/// lower end.
		/// </summary>
		public readonly NumericUpDown nuPort = new NumericUpDown { Left = 240, Top = 60, Width = 60, Maximum = 65535 };
		public readonly CheckBox cbDefault = new CheckBox { Text = "Windows credentials", Left = 10, Top = 90, Width = 260 };
		public readonly TextBox tbUser = new TextBox { Left = 85, Top = 115, Width = 150 };
		public readonly TextBox tbPassword = new TextBox { Left = 85, Top = 140, Width = 150, UseSystemPasswordChar = true };
		public readonly TextBox tbDomain = new TextBox { Left = 85, Top = 165, Width = 150 };
		public readonly Button btOk = new Button { Text = "OK", Left = 140, Top = 200, DialogResult = DialogResult.OK };
		private readonly Button btCancel = new Button { Text = "Cancel", Left = 225, Top = 200, DialogResult = DialogResult.Cancel };
		/// <summary>
		/// Store writes into this object. It stays null until Settings is assigned.
		/// </summary>
		private ProxySettings m_settings;

		public ProxyForm()
		{
			Text = "Proxy";
			ClientSize = new System.Drawing.Size(310, 235);
			FormBorderStyle = FormBorderStyle.FixedDialog;
			MaximizeBox = MinimizeBox = false;
			Controls.AddRange(new Control[] { rbSystem, rbDirect, rbManual, tbAddress, nuPort, cbDefault,
				new Label { Text = "User", Left = 10, Top = 118, Width = 70 }, tbUser,
				new Label { Text = "Password", Left = 10, Top = 143, Width = 70 }, tbPassword,
				new Label { Text = "Domain", Left = 10, Top = 168, Width = 70 }, tbDomain, btOk, btCancel });
			AcceptButton = btOk;
			CancelButton = btCancel;
			// AcceptButton routes Enter through btOk, so Enter also runs Store. Escape goes to
			// btCancel and skips it.
			btOk.Click += (s, e) => Store();
		}

		public ProxySettings Settings
		{
			get { return m_settings; }
			set
			{
				// Null becomes a fresh object with the ProxySettings defaults: System mode, port
				// 8080 and Windows credentials.
				m_settings = value ?? new ProxySettings();
				rbSystem.Checked = m_settings.ProxyMode == ProxySettings.Mode.System;
				rbDirect.Checked = m_settings.ProxyMode == ProxySettings.Mode.Direct;
				rbManual.Checked = m_settings.ProxyMode == ProxySettings.Mode.Manual;
				tbAddress.Text = m_settings.Address;
				// NumericUpDown throws for a Value outside its range, so the stored port is
				// clamped first. For example, -1 shows as 0 and 70000 shows as 65535.
				nuPort.Value = Math.Max(0, Math.Min(65535, m_settings.Port));
				cbDefault.Checked = m_settings.DefaultCredentials;
				tbUser.Text = m_settings.User;
				tbPassword.Text = m_settings.Password;
				tbDomain.Text = m_settings.Domain;
			}
		}

		private void Store()
		{
			// If Store runs before Settings is assigned, a new object with defaults receives the
			// entries.
			if (m_settings == null) m_settings = new ProxySettings();
			// Manual takes precedence over Direct. If neither is checked, the mode falls back to
			// System.
			m_settings.ProxyMode = rbManual.Checked ? ProxySettings.Mode.Manual : rbDirect.Checked ? ProxySettings.Mode.Direct : ProxySettings.Mode.System;
			m_settings.Address = tbAddress.Text;
			m_settings.Port = (int)nuPort.Value;
			m_settings.DefaultCredentials = cbDefault.Checked;
			m_settings.User = tbUser.Text;
			m_settings.Password = tbPassword.Text;
			m_settings.Domain = tbDomain.Text;
		}
	}
}
