/*
 * Provides a 48×48 grid of nine push-style radio buttons that edits a pair of text alignments, one
 * horizontal and one vertical. A click on a button stores the matching pair and raises
 * ValueModified. Through IStyleControl, SetSelectedValue reads both alignments from a style
 * dictionary and checks the matching button, and GetSelectedValue writes them back. The dictionary
 * keys come from PropertyHorz and PropertyVert, so these must be set before either interface
 * method runs. The Vertical and Horizontal properties only store values and change no button, so
 * SetButtons must be called after setting them from code.
 */
namespace Evdavik.StyleEditor
{
    #region Using directives

    using System;

    using System.Collections.Generic;

    using System.ComponentModel;

    using System.Drawing;

    using System.Windows.Forms;

    using Evdavik.Styles;

    #endregion





    /// <summary>
    /// Classe de gestion de l'alignement du texte du titre
    /// </summary>
    public class EditAlign : UserControl, IStyleControl
    {
        /// <summary>
        /// Nom de la propriété horizontale
        /// </summary>
        public string PropertyHorz;


        #region Attributs privés
        /// <summary>
        /// Alignement vertical
        /// </summary>
        private StringAlignment m_Vertical;

        /// <summary>
        /// Alignement horizontal
        /// </summary>
        private StringAlignment m_Horizontal;
        #endregion
        /// <summary>
        /// Nom de la propriété verticale
        /// </summary>
        public string PropertyVert;

        #region Event
        /// <summary>
        /// Notification de modification d'une propriété
        /// </summary>
        public event EventHandler ValueModified;
        #endregion


        /* --------------------------------------------------------------------------- */
        /// <summary>
        /// Constructeur
        /// </summary>
        public EditAlign()
        {
            // The buttons must exist before anything can check them. The default key names are set
            // after that and can be replaced afterwards to bind this editor to another pair of
            // style properties.
            this.InitializeComponent();
            this.PropertyVert = "VertAlignment";
            this.PropertyHorz = "HorzAlignment";
        }



        /* --------------------------------------------------------------------------- */
        /// <summary>
        /// Notification d'un changement de valeur
        /// </summary>
        private void OnValueModified()
        {
            // The null test keeps a click from throwing when nobody has subscribed. Handlers are
            // called synchronously with this control as sender and carry no data, so they must
            // read Horizontal and Vertical themselves.
            if (this.ValueModified != null)
                this.ValueModified(this, EventArgs.Empty);
        }


        #region Gestion des évènements

        /* --------------------------------------------------------------------------- */
        /// <summary>
        /// L'utilisateur à choisi un aligement
        /// </summary>
        /// <param name="sender">expéditeur du message (inutilisé)</param>
        /// <param name="e">argument du message (inutilisé)</param>
        private void BtnTopLeft_Click(object sender, EventArgs e)
        {
            // The first argument is the horizontal alignment and the second the vertical one. Near
            // is both left and top here, because StringAlignment.Near means the start of each
            // axis.
            this.SetUserAlignment(StringAlignment.Near, StringAlignment.Near);
        }


        /* --------------------------------------------------------------------------- */
        /// <summary>
        /// L'utilisateur à choisi un aligement
        /// </summary>
        /// <param name="sender">expéditeur du message (inutilisé)</param>
        /// <param name="e">argument du message (inutilisé)</param>
        private void BtnTopCenter_Click(object sender, EventArgs e)
        {
            // For top-centre, horizontal is Center and vertical is Near. The argument order is
            // column first, then row, which is the reverse of the button names.
            this.SetUserAlignment(StringAlignment.Center, StringAlignment.Near);
        }


        /* --------------------------------------------------------------------------- */
        /// <summary>
        /// L'utilisateur à choisi un aligement
        /// </summary>
        /// <param name="sender">expéditeur du message (inutilisé)</param>
        /// <param name="e">argument du message (inutilisé)</param>
        private void BtnTopRight_Click(object sender, EventArgs e)
        {
            // Far on the horizontal axis is the right column. Near on the vertical axis keeps it
            // in the top row.
            this.SetUserAlignment(StringAlignment.Far, StringAlignment.Near);
        }



        /* --------------------------------------------------------------------------- */
        /// <summary>
        /// L'utilisateur à choisi un aligement
        /// </summary>
        /// <param name="sender">expéditeur du message (inutilisé)</param>
        /// <param name="e">argument du message (inutilisé)</param>
        private void BtnMiddleLeft_Click(object sender, EventArgs e)
        {
            // This is the middle row, left column, so vertical is Center and horizontal is Near.
            this.SetUserAlignment(StringAlignment.Near, StringAlignment.Center);
        }


        /* --------------------------------------------------------------------------- */
        /// <summary>
        /// L'utilisateur à choisi un aligement
        /// </summary>
        /// <param name="sender">expéditeur du message (inutilisé)</param>
        /// <param name="e">argument du message (inutilisé)</param>
        private void BtnMiddleCenter_Click(object sender, EventArgs e)
        {
            // This is the centre of the grid, with both axes set to Center.
            this.SetUserAlignment(
                StringAlignment.Center, StringAlignment.Center);
        }


        /* --------------------------------------------------------------------------- */
        /// <summary>
        /// L'utilisateur à choisi un aligement
        /// </summary>
        /// <param name="sender">expéditeur du message (inutilisé)</param>
        /// <param name="e">argument du message (inutilisé)</param>
        private void BtnMiddleRight_Click(object sender, EventArgs e)
        {
            // This is the right column in the middle row: horizontal Far, vertical Center.
            this.SetUserAlignment(StringAlignment.Far, StringAlignment.Center);
        }


        /* --------------------------------------------------------------------------- */
        /// <summary>
        /// L'utilisateur à choisi un aligement
        /// </summary>
        /// <param name="sender">expéditeur du message (inutilisé)</param>
        /// <param name="e">argument du message (inutilisé)</param>
        private void BtnBottomLeft_Click(object sender, EventArgs e)
        {
            // This is the bottom row, left column. Vertical Far is the bottom and horizontal Near
            // is the left.
            this.SetUserAlignment(StringAlignment.Near, StringAlignment.Far);
        }


        /* --------------------------------------------------------------------------- */
        /// <summary>
        /// L'utilisateur à choisi un aligement
        /// </summary>
        /// <param name="sender">expéditeur du message (inutilisé)</param>
        /// <param name="e">argument du message (inutilisé)</param>
        private void BtnBottomCenter_Click(object sender, EventArgs e)
        {
            // This is the bottom row, centre column: horizontal Center, vertical Far.
            this.SetUserAlignment(StringAlignment.Center, StringAlignment.Far);
        }


        /* --------------------------------------------------------------------------- */
        /// <summary>
        /// L'utilisateur à choisi un aligement
        /// </summary>
        /// <param name="sender">expéditeur du message (inutilisé)</param>
        /// <param name="e">argument du message (inutilisé)</param>
        private void BtnBottomRight_Click(object sender, EventArgs e)
        {
            // This is the bottom-right corner, with Far on both axes.
            this.SetUserAlignment(StringAlignment.Far, StringAlignment.Far);
        }




        #endregion


        #region Propriétés et méthodes publiques

        /* --------------------------------------------------------------------------- */
        /// <summary>
        /// Alignement vertical
        /// </summary>
        public StringAlignment Vertical
        {
            // The backing field starts at Near, the default enum value, until a selection or a
            // load changes it.
            get { return this.m_Vertical; }
            // Setting this changes no button and raises no ValueModified. Callers that need the
            // grid to match must call SetButtons afterwards.
            set { this.m_Vertical = value; }
        }


        /* --------------------------------------------------------------------------- */
        /// <summary>
        /// Positionne les deux alignements au moyen de leur énumération
        /// </summary>
        /// <param name="horz">Alignement horizontal choisi</param>
        /// <param name="vert">Alignement vertical choisi</param>
        private void SetUserAlignment(StringAlignment horz, StringAlignment vert)
        {
            // Both fields are stored before the event fires, so a handler that reads Horizontal
            // and Vertical sees the new pair together and never a half-updated one.
            this.m_Horizontal = horz;
            this.m_Vertical = vert;

            // Only user clicks reach this method. Loading values through SetSelectedValue does not
            // come here, so it does not report a change.
            this.OnValueModified();
        }


        /* --------------------------------------------------------------------------- */
        /// <summary>
        /// Alignement horizontal
        /// </summary>
        public StringAlignment Horizontal
        {
            // Like Vertical, this setter only stores the value and leaves the buttons and
            // subscribers untouched.
            get { return this.m_Horizontal; }
            set { this.m_Horizontal = value; }
        }


        /* --------------------------------------------------------------------------- */
        /// <summary>
        /// Positionne les boutons au moyen des paramètres
        /// </summary>
        public void SetButtons()
        {
            // The outer switch picks the row from the vertical alignment, and each inner switch
            // picks the column from the horizontal one. For example, Vertical = Far and Horizontal
            // = Center reach BtnBottomCenter. A value outside the three enum members matches no
            // case, and no button is set.
            switch (this.m_Vertical)
            {
                // Alignement haut
                case StringAlignment.Near:

                    // In the top row, Near, Center and Far map to the left, centre and right
                    // buttons in that order.
                    switch (this.m_Horizontal)
                    {
                        // Alignement haut gauche
                        case StringAlignment.Near:
                            // Setting Checked from code raises no Click, so this does not call
                            // SetUserAlignment or fire ValueModified. As radio buttons in one
                            // container, checking this one clears whichever sibling was checked
                            // before.
                            this.BtnTopLeft.Checked = true;
                            break;

                        // Alignement haut centré
                        case StringAlignment.Center:
                            this.BtnTopCenter.Checked = true;
                            break;

                        // Alignement haut droit
                        case StringAlignment.Far:
                            this.BtnTopRight.Checked = true;
                            break;
                    }

                    // The break leaves the outer switch once a top-row button is chosen, so the
                    // other rows are never tested.
                    break;


                // Alignement milieu
                case StringAlignment.Center:

                    // The middle row uses the same horizontal-to-column mapping as the top row.
                    switch (this.m_Horizontal)
                    {
                        // Alignement milieu gauche
                        case StringAlignment.Near:
                            this.BtnMiddleLeft.Checked = true;
                            break;

                        // Alignement milieu centré
                        case StringAlignment.Center:
                            this.BtnMiddleCenter.Checked = true;
                            break;

                        // Alignement milieu droit
                        case StringAlignment.Far:
                            this.BtnMiddleRight.Checked = true;
                            break;
                    }

                    break;


                // Alignement bas
                case StringAlignment.Far:

                    // The bottom row also follows the same mapping, from Near as left to Far as
                    // right.
                    switch (this.m_Horizontal)
                    {
                        // Alignement bas gauche
                        case StringAlignment.Near:
                            this.BtnBottomLeft.Checked = true;
                            break;

                        // Alignement bas centré
                        case StringAlignment.Center:
                            this.BtnBottomCenter.Checked = true;
                            break;

                        // Alignement bas droit
                        case StringAlignment.Far:
                            this.BtnBottomRight.Checked = true;
                            break;
                    }

                    // When no case matches, execution simply reaches the end, and the previously
                    // checked button stays as it was.
                    break;
            }
        }
        #endregion





        #region IStyleControl




        /* --------------------------------------------------------------------------- */
        void IStyleControl.SetSelectedValue(IDictionary<string, StyleValue> values)
        {
            // Both keys must be present. If either is missing, neither alignment nor any button
            // changes, so a half-defined style leaves the editor's previous state intact.
            if ( values.ContainsKey(this.PropertyHorz) &&
                 values.ContainsKey(this.PropertyVert) )
            {
                // The explicit casts need each stored Value to convert to StringAlignment. The
                // properties are used here rather than SetUserAlignment, so loading raises no
                // ValueModified.
                this.Horizontal = (StringAlignment)values[this.PropertyHorz].Value;
                this.Vertical = (StringAlignment)values[this.PropertyVert].Value;

                // This is needed because the property setters leave the grid untouched. Without
                // it, the buttons would still show the previous style.
                this.SetButtons();
            }
        }





        /* --------------------------------------------------------------------------- */
        void IStyleControl.GetSelectedValue(IDictionary<string, StyleValue> values)
        {
            // Unlike SetSelectedValue, this method does not check for the keys first. It sets
            // Value on the StyleValue entries already stored under both keys, so the caller must
            // supply a dictionary that holds them.
            values[this.PropertyHorz].Value = this.Horizontal;
            values[this.PropertyVert].Value = this.Vertical;
        }





        #endregion





        #region Windows Form Designer generated code

        /// <summary>
        /// Libère les ressources utilisées
        /// </summary>
        /// <param name="disposing"></param>
        protected override void Dispose( bool disposing )
        {
            // The container is disposed only on an explicit Dispose call, when disposing is true.
            // It is skipped when the container was never created.
            if( disposing && (components != null) )
            {
                components.Dispose();
            }
            // The base call always runs, so the UserControl and its child buttons release their
            // own resources.
            base.Dispose( disposing );
        }



        /// <summary>
        /// Méthode interne pour Design de la fenêtre
        /// </summary>
        private void InitializeComponent()
        {
            this.BtnTopLeft = new System.Windows.Forms.RadioButton();
            this.BtnTopCenter = new System.Windows.Forms.RadioButton();
            this.BtnTopRight = new System.Windows.Forms.RadioButton();
            this.BtnMiddleRight = new System.Windows.Forms.RadioButton();
            this.BtnMiddleCenter = new System.Windows.Forms.RadioButton();
            this.BtnMiddleLeft = new System.Windows.Forms.RadioButton();
            this.BtnBottomRight = new System.Windows.Forms.RadioButton();
            this.BtnBottomCenter = new System.Windows.Forms.RadioButton();
            this.BtnBottomLeft = new System.Windows.Forms.RadioButton();
            this.SuspendLayout();
            // 
            // BtnTopLeft
            // 
            this.BtnTopLeft.Appearance = System.Windows.Forms.Appearance.Button;
            this.BtnTopLeft.Location = new System.Drawing.Point(0, 0);
            this.BtnTopLeft.Name = "BtnTopLeft";
            this.BtnTopLeft.Size = new System.Drawing.Size(16, 16);
            this.BtnTopLeft.TabIndex = 0;
            this.BtnTopLeft.UseVisualStyleBackColor = true;
            this.BtnTopLeft.Click += new System.EventHandler(this.BtnTopLeft_Click);
            // 
            // BtnTopCenter
            // 
            this.BtnTopCenter.Appearance = System.Windows.Forms.Appearance.Button;
            this.BtnTopCenter.Location = new System.Drawing.Point(16, 0);
            this.BtnTopCenter.Name = "BtnTopCenter";
            this.BtnTopCenter.Size = new System.Drawing.Size(16, 16);
            this.BtnTopCenter.TabIndex = 1;
            this.BtnTopCenter.UseVisualStyleBackColor = true;
            this.BtnTopCenter.Click += new System.EventHandler(this.BtnTopCenter_Click);
            // 
            // BtnTopRight
            // 
            this.BtnTopRight.Appearance = System.Windows.Forms.Appearance.Button;
            this.BtnTopRight.Location = new System.Drawing.Point(32, 0);
            this.BtnTopRight.Name = "BtnTopRight";
            this.BtnTopRight.Size = new System.Drawing.Size(16, 16);
            this.BtnTopRight.TabIndex = 2;
            this.BtnTopRight.UseVisualStyleBackColor = true;
            this.BtnTopRight.Click += new System.EventHandler(this.BtnTopRight_Click);
            // 
            // BtnMiddleRight
            // 
            this.BtnMiddleRight.Appearance = System.Windows.Forms.Appearance.Button;
            this.BtnMiddleRight.Location = new System.Drawing.Point(32, 16);
            this.BtnMiddleRight.Name = "BtnMiddleRight";
            this.BtnMiddleRight.Size = new System.Drawing.Size(16, 16);
            this.BtnMiddleRight.TabIndex = 5;
            this.BtnMiddleRight.UseVisualStyleBackColor = true;
            this.BtnMiddleRight.Click += new System.EventHandler(this.BtnMiddleRight_Click);
            // 
            // BtnMiddleCenter
            // 
            this.BtnMiddleCenter.Appearance = System.Windows.Forms.Appearance.Button;
            this.BtnMiddleCenter.Location = new System.Drawing.Point(16, 16);
            this.BtnMiddleCenter.Name = "BtnMiddleCenter";
            this.BtnMiddleCenter.Size = new System.Drawing.Size(16, 16);
            this.BtnMiddleCenter.TabIndex = 4;
            this.BtnMiddleCenter.UseVisualStyleBackColor = true;
            this.BtnMiddleCenter.Click += new System.EventHandler(this.BtnMiddleCenter_Click);
            // 
            // BtnMiddleLeft
            // 
            this.BtnMiddleLeft.Appearance = System.Windows.Forms.Appearance.Button;
            this.BtnMiddleLeft.Location = new System.Drawing.Point(0, 16);
            this.BtnMiddleLeft.Name = "BtnMiddleLeft";
            this.BtnMiddleLeft.Size = new System.Drawing.Size(16, 16);
            this.BtnMiddleLeft.TabIndex = 3;
            this.BtnMiddleLeft.UseVisualStyleBackColor = true;
            this.BtnMiddleLeft.Click += new System.EventHandler(this.BtnMiddleLeft_Click);
            // 
            // BtnBottomRight
            // 
            this.BtnBottomRight.Appearance = System.Windows.Forms.Appearance.Button;
            this.BtnBottomRight.Location = new System.Drawing.Point(32, 32);
            this.BtnBottomRight.Name = "BtnBottomRight";
            this.BtnBottomRight.Size = new System.Drawing.Size(16, 16);
            this.BtnBottomRight.TabIndex = 8;
            this.BtnBottomRight.UseVisualStyleBackColor = true;
            this.BtnBottomRight.Click += new System.EventHandler(this.BtnBottomRight_Click);
            // 
            // BtnBottomCenter
            // 
            this.BtnBottomCenter.Appearance = System.Windows.Forms.Appearance.Button;
            this.BtnBottomCenter.Location = new System.Drawing.Point(16, 32);
            this.BtnBottomCenter.Name = "BtnBottomCenter";
            this.BtnBottomCenter.Size = new System.Drawing.Size(16, 16);
            this.BtnBottomCenter.TabIndex = 7;
            this.BtnBottomCenter.UseVisualStyleBackColor = true;
            this.BtnBottomCenter.Click += new System.EventHandler(this.BtnBottomCenter_Click);
            // 
            // BtnBottomLeft
            // 
            this.BtnBottomLeft.Appearance = System.Windows.Forms.Appearance.Button;
            this.BtnBottomLeft.Location = new System.Drawing.Point(0, 32);
            this.BtnBottomLeft.Name = "BtnBottomLeft";
            this.BtnBottomLeft.Size = new System.Drawing.Size(16, 16);
            this.BtnBottomLeft.TabIndex = 6;
            this.BtnBottomLeft.UseVisualStyleBackColor = true;
            this.BtnBottomLeft.Click += new System.EventHandler(this.BtnBottomLeft_Click);
            // 
            // EditAlign
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.BtnBottomRight);
            this.Controls.Add(this.BtnBottomCenter);
            this.Controls.Add(this.BtnBottomLeft);
            this.Controls.Add(this.BtnMiddleRight);
            this.Controls.Add(this.BtnMiddleCenter);
            this.Controls.Add(this.BtnMiddleLeft);
            this.Controls.Add(this.BtnTopRight);
            this.Controls.Add(this.BtnTopCenter);
            this.Controls.Add(this.BtnTopLeft);
            this.Name = "EditAlign";
            this.Size = new System.Drawing.Size(48, 48);
            this.ResumeLayout(false);
        }
        #endregion
        /// <summary>
        /// Bouton
        /// </summary>
        private RadioButton BtnTopLeft;
        /// <summary>
        /// Bouton
        /// </summary>
        private RadioButton BtnTopCenter;
        /// <summary>
        /// Bouton
        /// </summary>
        private RadioButton BtnTopRight;
        /// <summary>
        /// Bouton
        /// </summary>
        private RadioButton BtnMiddleRight;
        /// <summary>
        /// Bouton
        /// </summary>
        private RadioButton BtnMiddleCenter;
        /// <summary>
        /// Bouton
        /// </summary>
        private RadioButton BtnMiddleLeft;
        /// <summary>
        /// Bouton
        /// </summary>
        private RadioButton BtnBottomRight;
        /// <summary>
        /// Bouton
        /// </summary>
        private RadioButton BtnBottomCenter;
        /// <summary>
        /// Bouton
        /// </summary>
        private RadioButton BtnBottomLeft;
        /// <summary>
        /// Conteneur des composants
        /// </summary>
        private IContainer components;
    }
}
