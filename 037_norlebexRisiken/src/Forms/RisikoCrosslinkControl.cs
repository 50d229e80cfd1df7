/*
 * Shows the risks linked to the current risk as a list and lets the user either open a linked risk
 * or, after a yes/no question, pass the current and the linked risk to a caller-supplied overwrite
 * callback. SetRisiko drives everything: it stores the callback, site and localization keys,
 * resolves each link through the inventory by its catalogue number and fills one row per resolved
 * risk. Clicks are routed by column, using the position recorded on the preceding MouseDown
 * because Click carries no coordinates. Culture changes re-translate the header label and every
 * row's button text, but only after SetRisiko has supplied a button key.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using System.Drawing;
using Evdavik;
using Evdavik.Basics;
// using Evdavik.Packages;
using Evdavik.Services;

namespace norlebex.Risiken.Forms
{
    public partial class RisikoCrosslinkControl : UserControl, ICultureChanged
    {
        private teldarel.data.Risiko _currentRisiko;
        private Action<teldarel.data.Risiko, teldarel.data.Risiko> _overwriteCallback;
        private int _risikoSite;
        private Point _lastLocation;
        private string _localizationKeyButton;
        private string _localizationWarning;

        public RisikoCrosslinkControl()
        {
            InitializeComponent();

            ResourceCulture.Handle(this);
            // Stays hidden until SetRisiko finds at least one linked risk.
            Visible = false;

            lvCrosslinks.Click += LvCrosslinksOnClick;
            lvCrosslinks.MouseDown += OnMouseDown;
        }

        private void OnMouseDown(object sender, MouseEventArgs mouseEventArgs)
        {
            _lastLocation = mouseEventArgs.Location;
        }

        public void OnCultureChanged()
        {
            // Until SetRisiko has run there is no button key, so nothing is translated.
            if (string.IsNullOrEmpty(_localizationKeyButton))
            {
                return;
            }

            lblCrosslinks.Text = Central.Instance.Translator()["Id.Risiko.VerknuepfteRisiken"];
            foreach (ListViewItem listViewItem in lvCrosslinks.Items)
            {
                // Index 1 is the button column that AddRisikoToVerknüpfteRisiken adds to every
                // row.
                listViewItem.SubItems[1].Text = Central.Instance.Translator()[_localizationKeyButton];
            }
        }

        public void SetRisiko(teldarel.data.Risiko risiko, teldarel.data.Risikoinventar risikoInventar,
            Action<teldarel.data.Risiko, teldarel.data.Risiko> overwriteCallback, int risikoSite,
            string localizationKeyButton, string localizationWarning)
        {
            _localizationWarning = localizationWarning;
            _risikoSite = risikoSite;
            _currentRisiko = risiko;
            _overwriteCallback = overwriteCallback;
            _localizationKeyButton = localizationKeyButton;

            // A null Links collection yields null here and is replaced by an empty list below.
            // Links whose number is not found in the inventory are dropped.
            var verknüpfteRisiken = risiko.Links
                ?.Select(l => risikoInventar.RiskByCatNr(l.Nr))
                .Where(r => r != null).ToList();
            if (verknüpfteRisiken == null)
            {
                verknüpfteRisiken = new List<teldarel.data.Risiko>();
            }

            Visible = verknüpfteRisiken.Any();
            lvCrosslinks.BeginUpdate();
            // The group box grows 25 px per row on top of a 25 px base: three linked risks give 25
            // + 3 * 25 = 100 px.
            gbCrosslink.Height = 25 + verknüpfteRisiken.Count * 25;
            lvCrosslinks.Items.Clear();
            for (int i = 0; i < verknüpfteRisiken.Count(); i++)
            {
                var verknüpftesRisiko = verknüpfteRisiken[i];
                AddRisikoToVerknüpfteRisiken(verknüpftesRisiko, i);
            }

            lvCrosslinks.EndUpdate();

            // Sets the header label text, which nothing else in SetRisiko does.
            OnCultureChanged();
        }

        private void AddRisikoToVerknüpfteRisiken(teldarel.data.Risiko risiko, int index)
        {
            // The row shows the title in column 0 and keeps the risk in Tag, so the click handler
            // can get it back.
            ListViewItem listViewItem = new ListViewItem(risiko.titel)
            {
                Tag = risiko
            };
            listViewItem.SubItems.Add(Central.Instance.Translator()[_localizationKeyButton]);
            lvCrosslinks.Items.Add(listViewItem);
        }

        private void LvCrosslinksOnClick(object sender, EventArgs eventArgs)
        {
            // Uses the MouseDown position, because the Click event itself has no location.
            ListViewHitTestInfo info = lvCrosslinks.HitTest(_lastLocation);

            // Column 0 opens the risk. Any other index, including -1 when the hit sub-item is not
            // found, is treated as the overwrite button.
            int column = info.Item.SubItems.IndexOf(info.SubItem);
            teldarel.data.Risiko risiko = info.Item.Tag as teldarel.data.Risiko;
            if (column == 0)
            {
                LinkClick(risiko);
            }
            else
            {
                OverwriteButtonClick(risiko);
            }
        }

        private void LinkClick(teldarel.data.Risiko risiko)
        {
            risiko.OnActivate(_risikoSite);
        }

        private void OverwriteButtonClick(teldarel.data.Risiko risiko)
        {
            if (Central.Instance.LocaleConsole().Question(_localizationWarning, ConsoleResult.YesNo, ConsoleCategory.ASTERISK) ==
                ConsoleResult.Yes)
            {
                // Runs only on a Yes answer and receives the current risk first, then the clicked
                // linked risk.
                _overwriteCallback.Invoke(_currentRisiko, risiko);
            }
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                // Detaches both list view handlers before the container is disposed.
                lvCrosslinks.Click -= LvCrosslinksOnClick;
                lvCrosslinks.MouseDown -= OnMouseDown;
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Vom Komponenten-Designer generierter Code

        /// <summary>
        /// Erforderliche Methode für die Designerunterstützung.
        /// Der Inhalt der Methode darf nicht mit dem Code-Editor geändert werden.
        /// </summary>
        private void InitializeComponent()
        {
            this.gbCrosslink = new System.Windows.Forms.GroupBox();
            this.lvCrosslinks = new System.Windows.Forms.ListView();
            this.columnHeader1 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader2 = new System.Windows.Forms.ColumnHeader();
            this.lblCrosslinks = new System.Windows.Forms.Label();
            this.gbCrosslink.SuspendLayout();
            this.SuspendLayout();
            //
            // gbCrosslink
            //
            this.gbCrosslink.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
            | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.gbCrosslink.Controls.Add(this.lvCrosslinks);
            this.gbCrosslink.Location = new System.Drawing.Point(0, 24);
            this.gbCrosslink.Name = "gbCrosslink";
            this.gbCrosslink.Size = new System.Drawing.Size(793, 157);
            this.gbCrosslink.TabIndex = 0;
            this.gbCrosslink.TabStop = false;
            //
            // lvCrosslinks
            //
            this.lvCrosslinks.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
            | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.lvCrosslinks.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.columnHeader1,
            this.columnHeader2});
            this.lvCrosslinks.Cursor = System.Windows.Forms.Cursors.Hand;
            this.lvCrosslinks.FullRowSelect = true;
            this.lvCrosslinks.GridLines = true;
            this.lvCrosslinks.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable;
            this.lvCrosslinks.HideSelection = false;
            this.lvCrosslinks.Items.AddRange(new System.Windows.Forms.ListViewItem[] {
            new System.Windows.Forms.ListViewItem(new string[] {
                        "Test1",
                        "Übernehmen"}, -1),
            new System.Windows.Forms.ListViewItem(new string[] {
                        "Test2",
                        "Übernehmen"}, -1)});
            this.lvCrosslinks.Location = new System.Drawing.Point(0, 4);
            this.lvCrosslinks.MinimumSize = new System.Drawing.Size(4, 100);
            this.lvCrosslinks.Name = "lvCrosslinks";
            this.lvCrosslinks.ShowItemToolTips = true;
            this.lvCrosslinks.Size = new System.Drawing.Size(787, 119);
            this.lvCrosslinks.TabIndex = 0;
            this.lvCrosslinks.UseCompatibleStateImageBehavior = false;
            this.lvCrosslinks.View = System.Windows.Forms.View.Details;
            //
            // columnHeader1
            //
            this.columnHeader1.Text = "";
            this.columnHeader1.Width = 570;
            //
            // columnHeader2
            //
            this.columnHeader2.Text = "";
            this.columnHeader2.Width = 212;
            //
            // lblCrosslinks
            //
            this.lblCrosslinks.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.lblCrosslinks.BackColor = System.Drawing.Color.SteelBlue;
            this.lblCrosslinks.Font = new System.Drawing.Font("Verdana", 9.75F, ((System.Drawing.FontStyle)((System.Drawing.FontStyle.Regular | System.Drawing.FontStyle.Bold))), System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblCrosslinks.ForeColor = System.Drawing.Color.White;
            this.lblCrosslinks.Location = new System.Drawing.Point(0, 6);
            this.lblCrosslinks.Margin = new System.Windows.Forms.Padding(3);
            this.lblCrosslinks.Name = "lblCrosslinks";
            this.lblCrosslinks.Size = new System.Drawing.Size(796, 16);
            this.lblCrosslinks.TabIndex = 24;
            this.lblCrosslinks.Text = "Verknüpfte Risiken";
            this.lblCrosslinks.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            //
            // RisikoCrosslinkControl
            //
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.lblCrosslinks);
            this.Controls.Add(this.gbCrosslink);
            this.MinimumSize = new System.Drawing.Size(0, 150);
            this.Name = "RisikoCrosslinkControl";
            this.Size = new System.Drawing.Size(796, 150);
            this.gbCrosslink.ResumeLayout(false);
            this.ResumeLayout(false);
        }

        #endregion

        private System.Windows.Forms.GroupBox gbCrosslink;
        private System.Windows.Forms.Label lblCrosslinks;
        private System.Windows.Forms.ListView lvCrosslinks;
        private System.Windows.Forms.ColumnHeader columnHeader1;
        private System.Windows.Forms.ColumnHeader columnHeader2;
        private System.ComponentModel.IContainer components;
    }
}
