/*
 * A Windows Forms control that lets the user choose a distribution for a Cabinet from a drop-down
 * and shows that distribution's editor control below it. SetCabinet attaches a cabinet, selects
 * the combo entry matching its Picked value and calls UpdatePicked to swap in the editor. It also
 * subscribes to the cabinet's PropertyChanged, so later changes to Picked run UpdatePicked again.
 * A committed combo selection writes Picked back to the cabinet. Editor controls are kept in a
 * case-insensitive cache keyed by distribution name, so switching back reuses the same instance;
 * with no cabinet a placeholder label is shown instead.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

using Evdavik.Distribution.Basics;

namespace Evdavik.Distribution {
    public class CabinetControl : UserControl {
        IDistributionControl m_currentControl;

        string[] m_AllowedDistributions;
        Dictionary<string, IDistributionControl> m_cache;

        Cabinet m_cabinet;
        teldarel.common.NumberFormatCluster m_nfc;
        Label m_empty;

        private System.ComponentModel.IContainer components;
        private ComboBox boxDistribution;

        public CabinetControl() {
            InitializeComponent();
            boxDistribution.DisplayMember = "Label";
            boxDistribution.ValueMember = "Member";
            // Passing null fills the combo with every registered distribution, through
            // ExistingAllowedDistributions.
            AllowedDistributions = null;
            // Placeholder sits just under the combo box, where UpdatePicked puts the editor
            // control (y=25).
            m_empty = new Label() { Text = "Kein Objekt", AutoSize = true, Location= new Point(5,28) };
            this.Controls.Add(m_empty);
            }



        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public string[] AllowedDistributions {
            get { return m_AllowedDistributions; }
            set {
                m_AllowedDistributions = value;
                // Each item is an anonymous object whose Member is the factory name and whose
                // Label is the translated label, matching the DisplayMember and ValueMember set in
                // the constructor.
                var visibleDists = from x in ExistingAllowedDistributions(m_AllowedDistributions)
                                   select new { Member = x.Name, Label = Central.Instance.Get<ILocalizeString>(Sole.Translator)[x.Label] };
                boxDistribution.DataSource = visibleDists.ToList();
                }
            }

        /// <summary>
        /// Unknown names are dropped; if none are left, or the input is null, every registered
        /// distribution is returned. Example: {"A","missing"} with only A registered yields [A],
        /// and {"missing"} yields all registered.
        /// </summary>
        private static ICollection<DistributionFactory> ExistingAllowedDistributions(string[] allowed) {
            if (allowed == null) {
                return Distributions.Registered;
                }

            var existing = (from x in allowed
                            select Distributions.GetSafe(x) into d
                            where d != null
                            select d).ToList();
            if(existing.Count <= 0) {
                return Distributions.Registered;
                }
            else {
                return existing;
                }
            }

        public void SetCabinet(Cabinet cabinet, teldarel.common.NumberFormatCluster nfc) {
            // Detach from the previous cabinet first so its Picked changes stop driving this
            // control.
            if (m_cabinet != null) {
                m_cabinet.PropertyChanged -= m_cabinet_PropertyChanged;
                }
            m_cabinet = cabinet;
            m_nfc = nfc;
            try {
                int idx = -1;
                for (int i = 0; i < boxDistribution.Items.Count; i++) {
                    // Items are anonymous types, so Member is read by reflection; if nothing
                    // matches, idx stays -1 and the selection is cleared.
                    if (cabinet != null && ((string)boxDistribution.Items[i].GetType().GetProperty("Member").GetValue(boxDistribution.Items[i], null)) == cabinet.Picked) {
                        idx = i;
                        break;
                    }
                }

                boxDistribution.SelectedIndex = idx;
                } catch (Exception) {
                //do nothing
                }
            // Runs even if selecting the combo entry threw, because that exception is swallowed
            // above.
            UpdatePicked();
            // Subscribing only after UpdatePicked keeps a Picked change during setup from
            // triggering a second update.
            if (m_cabinet != null) {
                m_cabinet.PropertyChanged += m_cabinet_PropertyChanged;
                }
            }

        private void UpdatePicked() {
            try {
                if (m_cabinet == null) {
                    if (m_currentControl != null) {
                        this.Controls.Remove(m_currentControl as Control);
                        m_currentControl = null;
                        }
                    m_empty.Visible = true;
                    return;
                    }
                var newControl = GetControl(m_cabinet.Picked);
                // Validates the outgoing editor's input before it may be removed.
                this.ValidateChildren();
                if (newControl != null && newControl != m_currentControl) {
                    CacheDistributionControl(m_cabinet.Picked, newControl);
                    if (m_currentControl != null) {
                        this.Controls.Remove(m_currentControl as Control);
                        }
                    m_currentControl = newControl;
                    var c = m_currentControl as Control;
                    c.Location = new System.Drawing.Point(3, 25);
                    this.Controls.Add(c);
                    // Resizes to fit the editor with a 3-pixel margin and a minimum width of 120;
                    // an editor with Right 200 and Bottom 80 gives a size of 203×83.
                    Size = new System.Drawing.Size(Math.Max(c.Right + 3, 120), c.Bottom + 3);
                    }

                if (m_currentControl != null) {
                    // Parameters are pushed on every call, even when the editor did not change.
                    m_currentControl.SetParameter(m_cabinet.PickedIllustration, m_nfc);
                    }
                m_empty.Visible = m_currentControl == null;
                } catch (Exception ex) {
                Central.Instance.Get<IErrorHandler>(Sole.ErrorHandler).ReportError(ex);
                }
            }

        private void m_cabinet_PropertyChanged(object sender, PropertyChangedEventArgs e) {
            if (e.PropertyName == "Picked") {
                UpdatePicked();
                }
            }


        private void CacheDistributionControl(string name, IDistributionControl control) {
            if (m_cache == null) {
                m_cache = new Dictionary<string, IDistributionControl>(StringComparer.InvariantCultureIgnoreCase);
                }

            // Re-adding the same instance does nothing; a different instance under the same name
            // (ignoring case) throws.
            if (m_cache.ContainsKey(name)) {
                if (m_cache[name] != control) {
                    throw new InvalidOperationException("Cache contains another object with the same key");
                    }
                }
            else {
                m_cache.Add(name, control);
                }
            }

        private IDistributionControl GetControl(string name) {
            IDistributionControl dist;
            // Returns the cached editor if there is one; otherwise a fresh control is created, and
            // UpdatePicked caches it.
            if (m_cache != null && m_cache.TryGetValue(name, out dist)) {
                return dist;
                }

            return Distributions.Get(name).CreateControl();
            }



        private void boxDistribution_SelectionChangeCommitted(object sender, EventArgs e) {
            if (m_cabinet != null) {
                // If the cabinet raises PropertyChanged for Picked, m_cabinet_PropertyChanged then
                // runs UpdatePicked to show the new editor.
                m_cabinet.Picked = boxDistribution.SelectedValue as string;
                }
            }

        protected override void Dispose(bool disposing) {
            if (disposing && components != null) {
                components.Dispose();
                }
            // Unsubscribing keeps the cabinet from calling back into a disposed control.
            if (disposing && m_cabinet != null) {
                m_cabinet.PropertyChanged -= m_cabinet_PropertyChanged;
                }
            base.Dispose(disposing);
            }

        private void InitializeComponent() {
            this.boxDistribution = new System.Windows.Forms.ComboBox();
            this.SuspendLayout();
            // 
            // boxDistribution
            // 
            this.boxDistribution.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.boxDistribution.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.boxDistribution.FormattingEnabled = true;
            this.boxDistribution.Location = new System.Drawing.Point(3, 3);
            this.boxDistribution.Name = "boxDistribution";
            this.boxDistribution.Size = new System.Drawing.Size(266, 21);
            this.boxDistribution.TabIndex = 0;
            this.boxDistribution.SelectionChangeCommitted += new System.EventHandler(this.boxDistribution_SelectionChangeCommitted);
            // 
            // CabinetControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.boxDistribution);
            this.Name = "CabinetControl";
            this.Size = new System.Drawing.Size(272, 150);
            this.ResumeLayout(false);
            }
        }
    }
