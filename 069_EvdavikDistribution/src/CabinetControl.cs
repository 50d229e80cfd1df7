/*
 * Shows a list of distribution factories and, below it, the editor control of the factory the
 * cabinet has picked. SetCabinet selects the list entry that matches the cabinet's Picked name and
 * subscribes to the cabinet's PropertyChanged. Each "Picked" change runs UpdatePicked, which swaps
 * in the matching editor and passes it the cabinet's picked illustration and the number formats.
 * Editors are created by their factory on first use and then reused from a cache keyed by name.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using Evdavik.Formatting;
using Evdavik.Services;
using teldarel.common;

namespace Evdavik.Distribution
{
	public partial class CabinetControl : UserControl
	{
		private IDistributionControl m_currentControl;
		private string[] m_AllowedDistributions;
		private Dictionary<string, IDistributionControl> m_cache;
		private Cabinet m_cabinet;

		private INumberFormatCluster m_nfc;

		private Label m_empty;

		public ICentralServiceProvider ServiceProvider { get; set; } = Central.Instance;

		public CabinetControl ()
		{
			InitializeComponent ();
			this.boxDistribution.DisplayMember = "Label";
			this.boxDistribution.ValueMember = "Member";
			AllowedDistributions = null;
            m_empty = new Label { Text = "Kein Objekt", AutoSize = true, Location = new Point (5, 28) };
			this.Controls.Add (m_empty);

		}

		private IDistributions Distributions
		{
			get
			{
				return ServiceProvider.Get<IDistributions> (Sole.Distributions);
			}
		}

		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public string[] AllowedDistributions
		{
			get
			{
				return m_AllowedDistributions;
			}
			set
			{
				m_AllowedDistributions = value;
				if (DesignMode)
					return;
				this.boxDistribution.DataSource = 
					ExistingAllowedDistributions (m_AllowedDistributions)
					.Select (x => new { Member = x.Name, 
						Label = Evdavik.Services._CentralServices.Translator (Central.Instance) [x.Label] }
						).ToList ();
				return;
			}
		}

		private ICollection<DistributionFactory> ExistingAllowedDistributions (string[] allowed)
		{
			if (Distributions == null)
				return Array.Empty<DistributionFactory> ();
			if (allowed == null)
				return Distributions.Registered;
			// Names for which GetSafe yields null are dropped. If none remain, for example when
			// allowed is {"x"} and there is no factory "x", all registered factories are shown
			// instead of an empty list.
			var factories = allowed.Select (x => Distributions.GetSafe (x)).Where (x => x != null).ToList ();
			return factories.Count == 0 ? Distributions.Registered : factories;
		}

		public void SetCabinet (Cabinet cabinet, INumberFormatCluster nfc)
		{
			// Remove the previous handler.
			if (m_cabinet != null) {
				// When moving to a new node (tree view),
				// remove the event handler.
				m_cabinet.PropertyChanged -= m_cabinet_PropertyChanged;
			}
			m_cabinet = cabinet;
			m_nfc = nfc;

			try
			{
				// Entries are anonymous objects, so Member is read by reflection, and the
				// comparison ignores case. When no entry matches, or cabinet is null, the index
				// stays -1 and the selection is cleared. Any exception here is swallowed, so
				// UpdatePicked still runs.
				int index = -1;
				for (int i = 0; i < boxDistribution.Items.Count; i++)
				{
					string member = (string)boxDistribution.Items [i].GetType ().GetProperty ("Member").GetValue (boxDistribution.Items [i], null);

					if (cabinet != null && string.Equals (member, cabinet.Picked, StringComparison.OrdinalIgnoreCase)) // the cabinet's "fix" is the list's "Fix"
					{
						index = i;
						break;
					}
				}
				boxDistribution.SelectedIndex = index;
			}
			catch (Exception)
			{
			}
			UpdatePicked ();
			if (m_cabinet != null) {
				// When you moving to a new node, you add a new handler.
				m_cabinet.PropertyChanged += m_cabinet_PropertyChanged;
			}
		}

		private void UpdatePicked ()
		{
			try
			{
				if (m_cabinet == null)
				{
					if (m_currentControl != null)
					{
						Controls.Remove (m_currentControl as Control);
						m_currentControl = null;
					}
					m_empty.Visible = true;
					return;
				}
				var control = GetControl (m_cabinet.Picked);
				this.ValidateChildren ();
				if (control != null && control != m_currentControl)
				{
					// GetControl returns the cached editor for a known name, so only a name that
					// is not yet in the cache gets a new entry. A different control under an
					// existing name would throw.
					CacheDistributionControl (m_cabinet.Picked, control);
					if (m_currentControl != null)
					{
						Controls.Remove (m_currentControl as Control);
					}
					m_currentControl = control;

					var ctl = m_currentControl as System.Windows.Forms.Control;
					ctl.Location = new Point (3, 25);
					Controls.Add (ctl);
					// Sizes this control to fit the editor with a 3-pixel margin and a minimum
					// width of 120. An editor with Right 203 and Bottom 125 gives 206 × 128.
					Size = new Size (Math.Max (ctl.Right + 3, 120), ctl.Bottom + 3);
				}


				if (m_currentControl != null) {
					// This runs even when the editor did not change, so a new cabinet with the
					// same Picked name still pushes its illustration and formats into the reused
					// editor.
					m_currentControl.SetParameter (m_cabinet.PickedIllustration, m_nfc);
				}
				m_empty.Visible = m_currentControl == null;
			}
			catch (Exception ex)
			{
				_CentralServices.ErrorHandler (Central.Instance).ReportError (ex);
			}
		}

		private void m_cabinet_PropertyChanged (object sender, PropertyChangedEventArgs e)
		{
			if (e.PropertyName == "Picked")
			{
				UpdatePicked ();
			}
		}

		private void CacheDistributionControl (string name, IDistributionControl control)
		{
			if (m_cache == null)
				m_cache = new Dictionary<string, IDistributionControl> (StringComparer.InvariantCultureIgnoreCase);
			if (m_cache.ContainsKey (name))
			{
				if (m_cache [name] != control)
				{
					throw new System.InvalidOperationException ("Cache contains another object with the same key");
				}
				else
				{
					return;
				}
			}
			else
			{
				m_cache.Add (name, control);
			}
		}

		private IDistributionControl GetControl (string name)
		{
			IDistributionControl control;
			if (m_cache != null && m_cache.TryGetValue (name, out control))
			{
				return control;
			}
			// On a cache miss the named factory builds a new editor. UpdatePicked caches it once
			// it is shown.
			return Distributions.Get (name).CreateControl ();
		}

		private void boxDistribution_SelectionChangeCommitted (object sender, EventArgs e)
		{
			if (m_cabinet != null)
			{
				m_cabinet.Picked = boxDistribution.SelectedValue as string;
			}
		}
	}
}
