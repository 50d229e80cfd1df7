#pragma warning disable IDE1006 // Benennungsstile
// ReSharper disable RedundantNameQualifier
namespace norlebex.Bonitaet
{
    partial class FormBonitaet
    {
        /// <summary> 
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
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
            this.components = new System.ComponentModel.Container();
            this.TableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            this.lblGerichtsstand = new System.Windows.Forms.Label();
            this.lblEigentümer = new System.Windows.Forms.Label();
            this.tbGerichtsstand = new System.Windows.Forms.TextBox();
            this.bindingSource1 = new System.Windows.Forms.BindingSource(this.components);
            this.tbEigentümer = new System.Windows.Forms.TextBox();
            this.lblKommAllg1 = new System.Windows.Forms.Label();
            this.lblKommAllg2 = new System.Windows.Forms.Label();
            this.tbKommAllg2 = new System.Windows.Forms.TextBox();
            this.lblKommRating = new System.Windows.Forms.Label();
            this.tbKommRating = new System.Windows.Forms.TextBox();
            this.lblKommCovenants = new System.Windows.Forms.Label();
            this.tbKommAllg1 = new System.Windows.Forms.TextBox();
            this.tBKommCovenants = new System.Windows.Forms.TextBox();
            this.tbAnalyst = new System.Windows.Forms.TextBox();
            this.tbAbteilung = new System.Windows.Forms.TextBox();
            this.tbTelefon = new System.Windows.Forms.TextBox();
            this.lblAnalyst = new System.Windows.Forms.Label();
            this.lblAbteilung = new System.Windows.Forms.Label();
            this.lblTelefon = new System.Windows.Forms.Label();
            this.dateJA = new System.Windows.Forms.DateTimePicker();
            this.lblDateJahresabschluss = new System.Windows.Forms.Label();
            this.boxRating = new System.Windows.Forms.ComboBox();
            this.ratingDataBindingSource1 = new System.Windows.Forms.BindingSource(this.components);
            this.lblZugewRating = new System.Windows.Forms.Label();
            this.lblSonderbhdlg = new System.Windows.Forms.Label();
            this.boxGrund = new System.Windows.Forms.ComboBox();
            this.grundDataBindingSource = new System.Windows.Forms.BindingSource(this.components);
            this.lblEmpfehlung = new System.Windows.Forms.Label();
            this.tbEmpfehlung = new System.Windows.Forms.TextBox();
            this.lblGrenzwertTNW = new System.Windows.Forms.Label();
            this.tbSicherheit = new System.Windows.Forms.TextBox();
            this.lblSicherheit = new System.Windows.Forms.Label();
            this.tbRatingHistorie = new System.Windows.Forms.TextBox();
            this.lblRatingHist = new System.Windows.Forms.Label();
            this.tbGrenzwertTNW = new System.Windows.Forms.TextBox();
            this.tBGrenzwertEKQ = new System.Windows.Forms.TextBox();
            this.lblGrenzwertEKQ = new System.Windows.Forms.Label();
            this.lblLimitart = new System.Windows.Forms.Label();
            this.textBox4 = new System.Windows.Forms.TextBox();
            this.checkBoxKonsolidierung = new System.Windows.Forms.CheckBox();
            this.lblKreditprüfung = new System.Windows.Forms.Label();
            this.dateKreditprüfung = new System.Windows.Forms.DateTimePicker();
            this.lblDateRating = new System.Windows.Forms.Label();
            this.dateRating = new System.Windows.Forms.DateTimePicker();
            this.lblExternesRating = new System.Windows.Forms.Label();
            this.tbExternesRating = new System.Windows.Forms.TextBox();
            this.lblGrenzwertRating = new System.Windows.Forms.Label();
            this.tBGrenzwertRating = new System.Windows.Forms.TextBox();
            this.TableLayoutPanel1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.bindingSource1)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.ratingDataBindingSource1)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.grundDataBindingSource)).BeginInit();
            this.SuspendLayout();
            // 
            // TableLayoutPanel1
            // 
            this.TableLayoutPanel1.AutoScroll = true;
            this.TableLayoutPanel1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.TableLayoutPanel1.ColumnCount = 4;
            this.TableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.TableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.TableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.TableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.TableLayoutPanel1.Controls.Add(this.lblGerichtsstand, 0, 0);
            this.TableLayoutPanel1.Controls.Add(this.lblEigentümer, 0, 1);
            this.TableLayoutPanel1.Controls.Add(this.tbGerichtsstand, 1, 0);
            this.TableLayoutPanel1.Controls.Add(this.tbEigentümer, 1, 1);
            this.TableLayoutPanel1.Controls.Add(this.lblKommAllg1, 0, 21);
            this.TableLayoutPanel1.Controls.Add(this.lblKommAllg2, 0, 22);
            this.TableLayoutPanel1.Controls.Add(this.tbKommAllg2, 1, 22);
            this.TableLayoutPanel1.Controls.Add(this.lblKommRating, 0, 19);
            this.TableLayoutPanel1.Controls.Add(this.tbKommRating, 1, 19);
            this.TableLayoutPanel1.Controls.Add(this.lblKommCovenants, 0, 20);
            this.TableLayoutPanel1.Controls.Add(this.tbKommAllg1, 1, 21);
            this.TableLayoutPanel1.Controls.Add(this.tBKommCovenants, 1, 20);
            this.TableLayoutPanel1.Controls.Add(this.tbAnalyst, 3, 0);
            this.TableLayoutPanel1.Controls.Add(this.tbAbteilung, 3, 1);
            this.TableLayoutPanel1.Controls.Add(this.tbTelefon, 3, 2);
            this.TableLayoutPanel1.Controls.Add(this.lblAnalyst, 2, 0);
            this.TableLayoutPanel1.Controls.Add(this.lblAbteilung, 2, 1);
            this.TableLayoutPanel1.Controls.Add(this.lblTelefon, 2, 2);
            this.TableLayoutPanel1.Controls.Add(this.dateJA, 1, 4);
            this.TableLayoutPanel1.Controls.Add(this.lblDateJahresabschluss, 0, 4);
            this.TableLayoutPanel1.Controls.Add(this.boxRating, 3, 18);
            this.TableLayoutPanel1.Controls.Add(this.lblZugewRating, 2, 18);
            this.TableLayoutPanel1.Controls.Add(this.lblSonderbhdlg, 0, 18);
            this.TableLayoutPanel1.Controls.Add(this.boxGrund, 1, 18);
            this.TableLayoutPanel1.Controls.Add(this.lblEmpfehlung, 0, 8);
            this.TableLayoutPanel1.Controls.Add(this.tbEmpfehlung, 1, 8);
            this.TableLayoutPanel1.Controls.Add(this.lblGrenzwertTNW, 2, 8);
            this.TableLayoutPanel1.Controls.Add(this.tbSicherheit, 1, 9);
            this.TableLayoutPanel1.Controls.Add(this.lblSicherheit, 0, 9);
            this.TableLayoutPanel1.Controls.Add(this.tbRatingHistorie, 1, 10);
            this.TableLayoutPanel1.Controls.Add(this.lblRatingHist, 0, 10);
            this.TableLayoutPanel1.Controls.Add(this.tbGrenzwertTNW, 3, 8);
            this.TableLayoutPanel1.Controls.Add(this.tBGrenzwertEKQ, 3, 9);
            this.TableLayoutPanel1.Controls.Add(this.lblGrenzwertEKQ, 2, 9);
            this.TableLayoutPanel1.Controls.Add(this.lblLimitart, 0, 11);
            this.TableLayoutPanel1.Controls.Add(this.textBox4, 1, 11);
            this.TableLayoutPanel1.Controls.Add(this.checkBoxKonsolidierung, 2, 4);
            this.TableLayoutPanel1.Controls.Add(this.lblKreditprüfung, 0, 5);
            this.TableLayoutPanel1.Controls.Add(this.dateKreditprüfung, 1, 5);
            this.TableLayoutPanel1.Controls.Add(this.lblDateRating, 0, 6);
            this.TableLayoutPanel1.Controls.Add(this.dateRating, 1, 6);
            this.TableLayoutPanel1.Controls.Add(this.lblExternesRating, 2, 6);
            this.TableLayoutPanel1.Controls.Add(this.tbExternesRating, 3, 6);
            this.TableLayoutPanel1.Controls.Add(this.lblGrenzwertRating, 2, 10);
            this.TableLayoutPanel1.Controls.Add(this.tBGrenzwertRating, 3, 10);
            this.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.TableLayoutPanel1.Location = new System.Drawing.Point(0, 0);
            this.TableLayoutPanel1.Margin = new System.Windows.Forms.Padding(4);
            this.TableLayoutPanel1.MinimumSize = new System.Drawing.Size(367, 462);
            this.TableLayoutPanel1.Name = "TableLayoutPanel1";
            this.TableLayoutPanel1.RowCount = 24;
            this.TableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.TableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.TableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.TableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 24F));
            this.TableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.TableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 36F));
            this.TableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.TableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 24F));
            this.TableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.TableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.TableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.TableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.TableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.TableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.TableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.TableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.TableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.TableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 24F));
            this.TableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.TableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.TableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.TableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.TableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.TableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.TableLayoutPanel1.Size = new System.Drawing.Size(1960, 1060);
            this.TableLayoutPanel1.TabIndex = 5;
            this.TableLayoutPanel1.Paint += new System.Windows.Forms.PaintEventHandler(this.TableLayoutPanel1_Paint);
            // 
            // lblGerichtsstand
            // 
            this.lblGerichtsstand.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.lblGerichtsstand.AutoSize = true;
            this.lblGerichtsstand.BackColor = System.Drawing.Color.Transparent;
            this.lblGerichtsstand.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.lblGerichtsstand.Location = new System.Drawing.Point(6, 0);
            this.lblGerichtsstand.Margin = new System.Windows.Forms.Padding(6, 0, 6, 0);
            this.lblGerichtsstand.Name = "lblGerichtsstand";
            this.lblGerichtsstand.Size = new System.Drawing.Size(265, 33);
            this.lblGerichtsstand.TabIndex = 0;
            this.lblGerichtsstand.Text = "Gerichtsstand";
            this.lblGerichtsstand.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lblEigentümer
            // 
            this.lblEigentümer.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.lblEigentümer.AutoSize = true;
            this.lblEigentümer.BackColor = System.Drawing.Color.Transparent;
            this.lblEigentümer.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.lblEigentümer.Location = new System.Drawing.Point(6, 33);
            this.lblEigentümer.Margin = new System.Windows.Forms.Padding(6, 0, 6, 0);
            this.lblEigentümer.Name = "lblEigentümer";
            this.lblEigentümer.Size = new System.Drawing.Size(265, 33);
            this.lblEigentümer.TabIndex = 0;
            this.lblEigentümer.Text = "Eigentümer";
            this.lblEigentümer.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // tbGerichtsstand
            // 
            this.tbGerichtsstand.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.tbGerichtsstand.DataBindings.Add(new System.Windows.Forms.Binding("Text", this.bindingSource1, "Gerichtsstand", true));
            this.tbGerichtsstand.Location = new System.Drawing.Point(279, 2);
            this.tbGerichtsstand.Margin = new System.Windows.Forms.Padding(2);
            this.tbGerichtsstand.MaximumSize = new System.Drawing.Size(730, 40);
            this.tbGerichtsstand.Name = "tbGerichtsstand";
            this.tbGerichtsstand.Size = new System.Drawing.Size(730, 29);
            this.tbGerichtsstand.TabIndex = 1;
            // 
            // bindingSource1
            // 
            this.bindingSource1.DataSource = typeof(norlebex.Bonitaet.BonitaetData);
            // 
            // tbEigentümer
            // 
            this.tbEigentümer.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.tbEigentümer.DataBindings.Add(new System.Windows.Forms.Binding("Text", this.bindingSource1, "Eigentümer", true));
            this.tbEigentümer.Location = new System.Drawing.Point(279, 35);
            this.tbEigentümer.Margin = new System.Windows.Forms.Padding(2);
            this.tbEigentümer.MaximumSize = new System.Drawing.Size(730, 40);
            this.tbEigentümer.Name = "tbEigentümer";
            this.tbEigentümer.Size = new System.Drawing.Size(730, 29);
            this.tbEigentümer.TabIndex = 2;
            // 
            // lblKommAllg1
            // 
            this.lblKommAllg1.Anchor = System.Windows.Forms.AnchorStyles.Left;
            this.lblKommAllg1.AutoSize = true;
            this.lblKommAllg1.Location = new System.Drawing.Point(6, 822);
            this.lblKommAllg1.Margin = new System.Windows.Forms.Padding(6, 0, 6, 0);
            this.lblKommAllg1.Name = "lblKommAllg1";
            this.lblKommAllg1.Size = new System.Drawing.Size(220, 25);
            this.lblKommAllg1.TabIndex = 27;
            this.lblKommAllg1.Text = "Kommentar Allgemein 1";
            // 
            // lblKommAllg2
            // 
            this.lblKommAllg2.Anchor = System.Windows.Forms.AnchorStyles.Left;
            this.lblKommAllg2.AutoSize = true;
            this.lblKommAllg2.Location = new System.Drawing.Point(6, 970);
            this.lblKommAllg2.Margin = new System.Windows.Forms.Padding(6, 0, 6, 0);
            this.lblKommAllg2.Name = "lblKommAllg2";
            this.lblKommAllg2.Size = new System.Drawing.Size(220, 25);
            this.lblKommAllg2.TabIndex = 28;
            this.lblKommAllg2.Text = "Kommentar Allgemein 2";
            // 
            // tbKommAllg2
            // 
            this.TableLayoutPanel1.SetColumnSpan(this.tbKommAllg2, 3);
            this.tbKommAllg2.DataBindings.Add(new System.Windows.Forms.Binding("Text", this.bindingSource1, "KommentarAllg2", true));
            this.tbKommAllg2.Location = new System.Drawing.Point(279, 911);
            this.tbKommAllg2.Margin = new System.Windows.Forms.Padding(2);
            this.tbKommAllg2.MaximumSize = new System.Drawing.Size(3297, 144);
            this.tbKommAllg2.MinimumSize = new System.Drawing.Size(4, 144);
            this.tbKommAllg2.Multiline = true;
            this.tbKommAllg2.Name = "tbKommAllg2";
            this.tbKommAllg2.Size = new System.Drawing.Size(1675, 144);
            this.tbKommAllg2.TabIndex = 23;
            // 
            // lblKommRating
            // 
            this.lblKommRating.Anchor = System.Windows.Forms.AnchorStyles.Left;
            this.lblKommRating.AutoSize = true;
            this.lblKommRating.Location = new System.Drawing.Point(6, 526);
            this.lblKommRating.Margin = new System.Windows.Forms.Padding(6, 0, 6, 0);
            this.lblKommRating.Name = "lblKommRating";
            this.lblKommRating.Size = new System.Drawing.Size(173, 25);
            this.lblKommRating.TabIndex = 35;
            this.lblKommRating.Text = "Kommentar Rating";
            // 
            // tbKommRating
            // 
            this.TableLayoutPanel1.SetColumnSpan(this.tbKommRating, 3);
            this.tbKommRating.DataBindings.Add(new System.Windows.Forms.Binding("Text", this.bindingSource1, "KommentarRating", true));
            this.tbKommRating.Location = new System.Drawing.Point(279, 467);
            this.tbKommRating.Margin = new System.Windows.Forms.Padding(2);
            this.tbKommRating.MaximumSize = new System.Drawing.Size(3297, 70);
            this.tbKommRating.MinimumSize = new System.Drawing.Size(4, 144);
            this.tbKommRating.Multiline = true;
            this.tbKommRating.Name = "tbKommRating";
            this.tbKommRating.Size = new System.Drawing.Size(1675, 144);
            this.tbKommRating.TabIndex = 20;
            // 
            // lblKommCovenants
            // 
            this.lblKommCovenants.Anchor = System.Windows.Forms.AnchorStyles.Left;
            this.lblKommCovenants.AutoSize = true;
            this.lblKommCovenants.Location = new System.Drawing.Point(6, 674);
            this.lblKommCovenants.Margin = new System.Windows.Forms.Padding(6, 0, 6, 0);
            this.lblKommCovenants.Name = "lblKommCovenants";
            this.lblKommCovenants.Size = new System.Drawing.Size(213, 25);
            this.lblKommCovenants.TabIndex = 41;
            this.lblKommCovenants.Text = "Kommentar Covenants";
            // 
            // tbKommAllg1
            // 
            this.TableLayoutPanel1.SetColumnSpan(this.tbKommAllg1, 3);
            this.tbKommAllg1.DataBindings.Add(new System.Windows.Forms.Binding("Text", this.bindingSource1, "KommentarAllg1", true));
            this.tbKommAllg1.Location = new System.Drawing.Point(279, 763);
            this.tbKommAllg1.Margin = new System.Windows.Forms.Padding(2);
            this.tbKommAllg1.MaximumSize = new System.Drawing.Size(3297, 144);
            this.tbKommAllg1.MinimumSize = new System.Drawing.Size(4, 144);
            this.tbKommAllg1.Multiline = true;
            this.tbKommAllg1.Name = "tbKommAllg1";
            this.tbKommAllg1.Size = new System.Drawing.Size(1675, 144);
            this.tbKommAllg1.TabIndex = 22;
            // 
            // tBKommCovenants
            // 
            this.TableLayoutPanel1.SetColumnSpan(this.tBKommCovenants, 3);
            this.tBKommCovenants.DataBindings.Add(new System.Windows.Forms.Binding("Text", this.bindingSource1, "KommentarCovenants", true));
            this.tBKommCovenants.Location = new System.Drawing.Point(279, 615);
            this.tBKommCovenants.Margin = new System.Windows.Forms.Padding(2);
            this.tBKommCovenants.MaximumSize = new System.Drawing.Size(3297, 4);
            this.tBKommCovenants.MinimumSize = new System.Drawing.Size(4, 144);
            this.tBKommCovenants.Multiline = true;
            this.tBKommCovenants.Name = "tBKommCovenants";
            this.tBKommCovenants.Size = new System.Drawing.Size(1675, 144);
            this.tBKommCovenants.TabIndex = 21;
            // 
            // tbAnalyst
            // 
            this.tbAnalyst.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.tbAnalyst.DataBindings.Add(new System.Windows.Forms.Binding("Text", this.bindingSource1, "Analyst", true));
            this.tbAnalyst.Location = new System.Drawing.Point(1224, 2);
            this.tbAnalyst.Margin = new System.Windows.Forms.Padding(2);
            this.tbAnalyst.MaximumSize = new System.Drawing.Size(730, 40);
            this.tbAnalyst.Name = "tbAnalyst";
            this.tbAnalyst.Size = new System.Drawing.Size(730, 29);
            this.tbAnalyst.TabIndex = 3;
            // 
            // tbAbteilung
            // 
            this.tbAbteilung.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.tbAbteilung.DataBindings.Add(new System.Windows.Forms.Binding("Text", this.bindingSource1, "Abteilung", true));
            this.tbAbteilung.Location = new System.Drawing.Point(1224, 35);
            this.tbAbteilung.Margin = new System.Windows.Forms.Padding(2);
            this.tbAbteilung.MaximumSize = new System.Drawing.Size(730, 40);
            this.tbAbteilung.Name = "tbAbteilung";
            this.tbAbteilung.Size = new System.Drawing.Size(730, 29);
            this.tbAbteilung.TabIndex = 4;
            // 
            // tbTelefon
            // 
            this.tbTelefon.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.tbTelefon.DataBindings.Add(new System.Windows.Forms.Binding("Text", this.bindingSource1, "Telefon", true));
            this.tbTelefon.Location = new System.Drawing.Point(1224, 68);
            this.tbTelefon.Margin = new System.Windows.Forms.Padding(2);
            this.tbTelefon.MaximumSize = new System.Drawing.Size(730, 40);
            this.tbTelefon.Name = "tbTelefon";
            this.tbTelefon.Size = new System.Drawing.Size(730, 29);
            this.tbTelefon.TabIndex = 5;
            // 
            // lblAnalyst
            // 
            this.lblAnalyst.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.lblAnalyst.AutoSize = true;
            this.lblAnalyst.Location = new System.Drawing.Point(1017, 0);
            this.lblAnalyst.Margin = new System.Windows.Forms.Padding(6, 0, 6, 0);
            this.lblAnalyst.Name = "lblAnalyst";
            this.lblAnalyst.Size = new System.Drawing.Size(199, 33);
            this.lblAnalyst.TabIndex = 46;
            this.lblAnalyst.Text = "Analyst";
            this.lblAnalyst.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lblAbteilung
            // 
            this.lblAbteilung.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.lblAbteilung.AutoSize = true;
            this.lblAbteilung.Location = new System.Drawing.Point(1017, 33);
            this.lblAbteilung.Margin = new System.Windows.Forms.Padding(6, 0, 6, 0);
            this.lblAbteilung.Name = "lblAbteilung";
            this.lblAbteilung.Size = new System.Drawing.Size(199, 33);
            this.lblAbteilung.TabIndex = 47;
            this.lblAbteilung.Text = "Abteilung";
            this.lblAbteilung.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lblTelefon
            // 
            this.lblTelefon.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.lblTelefon.AutoSize = true;
            this.lblTelefon.Location = new System.Drawing.Point(1017, 66);
            this.lblTelefon.Margin = new System.Windows.Forms.Padding(6, 0, 6, 0);
            this.lblTelefon.Name = "lblTelefon";
            this.lblTelefon.Size = new System.Drawing.Size(199, 33);
            this.lblTelefon.TabIndex = 48;
            this.lblTelefon.Text = "Telefon";
            this.lblTelefon.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // dateJA
            // 
            this.dateJA.DataBindings.Add(new System.Windows.Forms.Binding("Value", this.bindingSource1, "JAPer", true));
            this.dateJA.Location = new System.Drawing.Point(283, 129);
            this.dateJA.Margin = new System.Windows.Forms.Padding(6);
            this.dateJA.Name = "dateJA";
            this.dateJA.Size = new System.Drawing.Size(363, 29);
            this.dateJA.TabIndex = 7;
            // 
            // lblDateJahresabschluss
            // 
            this.lblDateJahresabschluss.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.lblDateJahresabschluss.AutoSize = true;
            this.lblDateJahresabschluss.BackColor = System.Drawing.Color.Transparent;
            this.lblDateJahresabschluss.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.lblDateJahresabschluss.Location = new System.Drawing.Point(6, 123);
            this.lblDateJahresabschluss.Margin = new System.Windows.Forms.Padding(6, 0, 6, 0);
            this.lblDateJahresabschluss.Name = "lblDateJahresabschluss";
            this.lblDateJahresabschluss.Size = new System.Drawing.Size(265, 41);
            this.lblDateJahresabschluss.TabIndex = 0;
            this.lblDateJahresabschluss.Text = "Jahresabschluss von";
            this.lblDateJahresabschluss.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // boxRating
            // 
            this.boxRating.DataBindings.Add(new System.Windows.Forms.Binding("SelectedValue", this.bindingSource1, "RatingNote", true));
            this.boxRating.DataSource = this.ratingDataBindingSource1;
            this.boxRating.DisplayMember = "value";
            this.boxRating.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.boxRating.FormattingEnabled = true;
            this.boxRating.Location = new System.Drawing.Point(1228, 427);
            this.boxRating.Margin = new System.Windows.Forms.Padding(6);
            this.boxRating.Name = "boxRating";
            this.boxRating.Size = new System.Drawing.Size(363, 32);
            this.boxRating.TabIndex = 19;
            this.boxRating.ValueMember = "key";
            // 
            // ratingDataBindingSource1
            // 
            this.ratingDataBindingSource1.DataSource = typeof(norlebex.Bonitaet.BoxData);
            // 
            // lblZugewRating
            // 
            this.lblZugewRating.Anchor = System.Windows.Forms.AnchorStyles.Left;
            this.lblZugewRating.AutoSize = true;
            this.lblZugewRating.Location = new System.Drawing.Point(1017, 430);
            this.lblZugewRating.Margin = new System.Windows.Forms.Padding(6, 0, 6, 0);
            this.lblZugewRating.Name = "lblZugewRating";
            this.lblZugewRating.Size = new System.Drawing.Size(199, 25);
            this.lblZugewRating.TabIndex = 32;
            this.lblZugewRating.Text = "Zugewiesenes Rating";
            // 
            // lblSonderbhdlg
            // 
            this.lblSonderbhdlg.Anchor = System.Windows.Forms.AnchorStyles.Left;
            this.lblSonderbhdlg.AutoSize = true;
            this.lblSonderbhdlg.Location = new System.Drawing.Point(6, 430);
            this.lblSonderbhdlg.Margin = new System.Windows.Forms.Padding(6, 0, 6, 0);
            this.lblSonderbhdlg.Name = "lblSonderbhdlg";
            this.lblSonderbhdlg.Size = new System.Drawing.Size(265, 25);
            this.lblSonderbhdlg.TabIndex = 31;
            this.lblSonderbhdlg.Text = "Grund für Sonderbehandlung";
            // 
            // boxGrund
            // 
            this.boxGrund.DataBindings.Add(new System.Windows.Forms.Binding("SelectedValue", this.bindingSource1, "RatingGrund", true));
            this.boxGrund.DataSource = this.grundDataBindingSource;
            this.boxGrund.DisplayMember = "value";
            this.boxGrund.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.boxGrund.FormattingEnabled = true;
            this.boxGrund.Location = new System.Drawing.Point(283, 427);
            this.boxGrund.Margin = new System.Windows.Forms.Padding(6);
            this.boxGrund.Name = "boxGrund";
            this.boxGrund.Size = new System.Drawing.Size(363, 32);
            this.boxGrund.TabIndex = 18;
            this.boxGrund.ValueMember = "key";
            this.boxGrund.SelectedIndexChanged += new System.EventHandler(this.boxGrund_SelectedIndexChanged);
            // 
            // grundDataBindingSource
            // 
            this.grundDataBindingSource.DataSource = typeof(norlebex.Bonitaet.BoxData);
            // 
            // lblEmpfehlung
            // 
            this.lblEmpfehlung.Anchor = System.Windows.Forms.AnchorStyles.Left;
            this.lblEmpfehlung.AutoSize = true;
            this.lblEmpfehlung.Location = new System.Drawing.Point(6, 269);
            this.lblEmpfehlung.Margin = new System.Windows.Forms.Padding(6, 0, 6, 0);
            this.lblEmpfehlung.Name = "lblEmpfehlung";
            this.lblEmpfehlung.Size = new System.Drawing.Size(116, 25);
            this.lblEmpfehlung.TabIndex = 19;
            this.lblEmpfehlung.Text = "Empfehlung";
            // 
            // tbEmpfehlung
            // 
            this.tbEmpfehlung.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.tbEmpfehlung.DataBindings.Add(new System.Windows.Forms.Binding("Text", this.bindingSource1, "Recommendation", true));
            this.tbEmpfehlung.Location = new System.Drawing.Point(279, 267);
            this.tbEmpfehlung.Margin = new System.Windows.Forms.Padding(2);
            this.tbEmpfehlung.MaximumSize = new System.Drawing.Size(730, 40);
            this.tbEmpfehlung.Name = "tbEmpfehlung";
            this.tbEmpfehlung.Size = new System.Drawing.Size(730, 29);
            this.tbEmpfehlung.TabIndex = 11;
            // 
            // lblGrenzwertTNW
            // 
            this.lblGrenzwertTNW.Anchor = System.Windows.Forms.AnchorStyles.Left;
            this.lblGrenzwertTNW.AutoSize = true;
            this.lblGrenzwertTNW.Location = new System.Drawing.Point(1017, 269);
            this.lblGrenzwertTNW.Margin = new System.Windows.Forms.Padding(6, 0, 6, 0);
            this.lblGrenzwertTNW.Name = "lblGrenzwertTNW";
            this.lblGrenzwertTNW.Size = new System.Drawing.Size(153, 25);
            this.lblGrenzwertTNW.TabIndex = 51;
            this.lblGrenzwertTNW.Text = "Grenzwert TNW";
            // 
            // tbSicherheit
            // 
            this.tbSicherheit.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.tbSicherheit.DataBindings.Add(new System.Windows.Forms.Binding("Text", this.bindingSource1, "Sicherheit", true));
            this.tbSicherheit.Location = new System.Drawing.Point(279, 300);
            this.tbSicherheit.Margin = new System.Windows.Forms.Padding(2);
            this.tbSicherheit.MaximumSize = new System.Drawing.Size(730, 40);
            this.tbSicherheit.Name = "tbSicherheit";
            this.tbSicherheit.Size = new System.Drawing.Size(730, 29);
            this.tbSicherheit.TabIndex = 12;
            // 
            // lblSicherheit
            // 
            this.lblSicherheit.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left)));
            this.lblSicherheit.AutoSize = true;
            this.lblSicherheit.Location = new System.Drawing.Point(6, 298);
            this.lblSicherheit.Margin = new System.Windows.Forms.Padding(6, 0, 6, 0);
            this.lblSicherheit.Name = "lblSicherheit";
            this.lblSicherheit.Size = new System.Drawing.Size(243, 33);
            this.lblSicherheit.TabIndex = 20;
            this.lblSicherheit.Text = "Sicherheit / WKV / Vertrag";
            this.lblSicherheit.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // tbRatingHistorie
            // 
            this.tbRatingHistorie.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.tbRatingHistorie.DataBindings.Add(new System.Windows.Forms.Binding("Text", this.bindingSource1, "RatingHistorie", true));
            this.tbRatingHistorie.Location = new System.Drawing.Point(279, 333);
            this.tbRatingHistorie.Margin = new System.Windows.Forms.Padding(2);
            this.tbRatingHistorie.MaximumSize = new System.Drawing.Size(730, 40);
            this.tbRatingHistorie.Name = "tbRatingHistorie";
            this.tbRatingHistorie.Size = new System.Drawing.Size(730, 29);
            this.tbRatingHistorie.TabIndex = 13;
            // 
            // lblRatingHist
            // 
            this.lblRatingHist.Anchor = System.Windows.Forms.AnchorStyles.Left;
            this.lblRatingHist.AutoSize = true;
            this.lblRatingHist.Location = new System.Drawing.Point(6, 335);
            this.lblRatingHist.Margin = new System.Windows.Forms.Padding(6, 0, 6, 0);
            this.lblRatingHist.Name = "lblRatingHist";
            this.lblRatingHist.Size = new System.Drawing.Size(137, 25);
            this.lblRatingHist.TabIndex = 21;
            this.lblRatingHist.Text = "Rating Historie";
            // 
            // tbGrenzwertTNW
            // 
            this.tbGrenzwertTNW.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.tbGrenzwertTNW.DataBindings.Add(new System.Windows.Forms.Binding("Text", this.bindingSource1, "GrenzwertTNW", true));
            this.tbGrenzwertTNW.Location = new System.Drawing.Point(1224, 267);
            this.tbGrenzwertTNW.Margin = new System.Windows.Forms.Padding(2);
            this.tbGrenzwertTNW.MaximumSize = new System.Drawing.Size(730, 40);
            this.tbGrenzwertTNW.Name = "tbGrenzwertTNW";
            this.tbGrenzwertTNW.Size = new System.Drawing.Size(730, 29);
            this.tbGrenzwertTNW.TabIndex = 15;
            // 
            // tBGrenzwertEKQ
            // 
            this.tBGrenzwertEKQ.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.tBGrenzwertEKQ.DataBindings.Add(new System.Windows.Forms.Binding("Text", this.bindingSource1, "GrenzwertEKQ", true));
            this.tBGrenzwertEKQ.Location = new System.Drawing.Point(1224, 300);
            this.tBGrenzwertEKQ.Margin = new System.Windows.Forms.Padding(2);
            this.tBGrenzwertEKQ.MaximumSize = new System.Drawing.Size(730, 40);
            this.tBGrenzwertEKQ.Name = "tBGrenzwertEKQ";
            this.tBGrenzwertEKQ.Size = new System.Drawing.Size(730, 29);
            this.tBGrenzwertEKQ.TabIndex = 16;
            // 
            // lblGrenzwertEKQ
            // 
            this.lblGrenzwertEKQ.Anchor = System.Windows.Forms.AnchorStyles.Left;
            this.lblGrenzwertEKQ.AutoSize = true;
            this.lblGrenzwertEKQ.Location = new System.Drawing.Point(1017, 302);
            this.lblGrenzwertEKQ.Margin = new System.Windows.Forms.Padding(6, 0, 6, 0);
            this.lblGrenzwertEKQ.Name = "lblGrenzwertEKQ";
            this.lblGrenzwertEKQ.Size = new System.Drawing.Size(149, 25);
            this.lblGrenzwertEKQ.TabIndex = 37;
            this.lblGrenzwertEKQ.Text = "Grenzwert EKQ";
            // 
            // lblLimitart
            // 
            this.lblLimitart.Anchor = System.Windows.Forms.AnchorStyles.Left;
            this.lblLimitart.AutoSize = true;
            this.lblLimitart.Location = new System.Drawing.Point(6, 368);
            this.lblLimitart.Margin = new System.Windows.Forms.Padding(6, 0, 6, 0);
            this.lblLimitart.Name = "lblLimitart";
            this.lblLimitart.Size = new System.Drawing.Size(74, 25);
            this.lblLimitart.TabIndex = 22;
            this.lblLimitart.Text = "Limitart";
            // 
            // textBox4
            // 
            this.textBox4.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.textBox4.DataBindings.Add(new System.Windows.Forms.Binding("Text", this.bindingSource1, "CDS", true));
            this.textBox4.Location = new System.Drawing.Point(279, 366);
            this.textBox4.Margin = new System.Windows.Forms.Padding(2);
            this.textBox4.MaximumSize = new System.Drawing.Size(730, 50);
            this.textBox4.Name = "textBox4";
            this.textBox4.Size = new System.Drawing.Size(730, 29);
            this.textBox4.TabIndex = 14;
            // 
            // checkBoxKonsolidierung
            // 
            this.checkBoxKonsolidierung.AutoSize = true;
            this.checkBoxKonsolidierung.DataBindings.Add(new System.Windows.Forms.Binding("Checked", this.bindingSource1, "Konsolidierung", true));
            this.checkBoxKonsolidierung.Location = new System.Drawing.Point(1017, 129);
            this.checkBoxKonsolidierung.Margin = new System.Windows.Forms.Padding(6);
            this.checkBoxKonsolidierung.Name = "checkBoxKonsolidierung";
            this.checkBoxKonsolidierung.Size = new System.Drawing.Size(168, 29);
            this.checkBoxKonsolidierung.TabIndex = 6;
            this.checkBoxKonsolidierung.Text = "Konsolidierung";
            this.checkBoxKonsolidierung.UseVisualStyleBackColor = true;
            // 
            // lblKreditprüfung
            // 
            this.lblKreditprüfung.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.lblKreditprüfung.AutoSize = true;
            this.lblKreditprüfung.BackColor = System.Drawing.Color.Transparent;
            this.lblKreditprüfung.CausesValidation = false;
            this.lblKreditprüfung.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.lblKreditprüfung.Location = new System.Drawing.Point(6, 164);
            this.lblKreditprüfung.Margin = new System.Windows.Forms.Padding(6, 0, 6, 0);
            this.lblKreditprüfung.Name = "lblKreditprüfung";
            this.lblKreditprüfung.Size = new System.Drawing.Size(265, 36);
            this.lblKreditprüfung.TabIndex = 45;
            this.lblKreditprüfung.Text = "letzte Kreditüberprüfung";
            this.lblKreditprüfung.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // dateKreditprüfung
            // 
            this.dateKreditprüfung.DataBindings.Add(new System.Windows.Forms.Binding("Value", this.bindingSource1, "KreditprüfungPer", true));
            this.dateKreditprüfung.Location = new System.Drawing.Point(283, 170);
            this.dateKreditprüfung.Margin = new System.Windows.Forms.Padding(6);
            this.dateKreditprüfung.Name = "dateKreditprüfung";
            this.dateKreditprüfung.Size = new System.Drawing.Size(363, 29);
            this.dateKreditprüfung.TabIndex = 8;
            // 
            // lblDateRating
            // 
            this.lblDateRating.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.lblDateRating.AutoSize = true;
            this.lblDateRating.BackColor = System.Drawing.Color.Transparent;
            this.lblDateRating.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.lblDateRating.Location = new System.Drawing.Point(6, 200);
            this.lblDateRating.Margin = new System.Windows.Forms.Padding(6, 0, 6, 0);
            this.lblDateRating.Name = "lblDateRating";
            this.lblDateRating.Size = new System.Drawing.Size(265, 41);
            this.lblDateRating.TabIndex = 0;
            this.lblDateRating.Text = "Rating von";
            this.lblDateRating.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // dateRating
            // 
            this.dateRating.DataBindings.Add(new System.Windows.Forms.Binding("Value", this.bindingSource1, "RatingPer", true));
            this.dateRating.Location = new System.Drawing.Point(283, 206);
            this.dateRating.Margin = new System.Windows.Forms.Padding(6);
            this.dateRating.Name = "dateRating";
            this.dateRating.Size = new System.Drawing.Size(363, 29);
            this.dateRating.TabIndex = 9;
            // 
            // lblExternesRating
            // 
            this.lblExternesRating.Anchor = System.Windows.Forms.AnchorStyles.Left;
            this.lblExternesRating.AutoSize = true;
            this.lblExternesRating.Location = new System.Drawing.Point(1017, 208);
            this.lblExternesRating.Margin = new System.Windows.Forms.Padding(6, 0, 6, 0);
            this.lblExternesRating.Name = "lblExternesRating";
            this.lblExternesRating.Size = new System.Drawing.Size(149, 25);
            this.lblExternesRating.TabIndex = 53;
            this.lblExternesRating.Text = "Externes Rating";
            // 
            // tbExternesRating
            // 
            this.tbExternesRating.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.tbExternesRating.DataBindings.Add(new System.Windows.Forms.Binding("Text", this.bindingSource1, "ExternesRating", true));
            this.tbExternesRating.Location = new System.Drawing.Point(1224, 202);
            this.tbExternesRating.Margin = new System.Windows.Forms.Padding(2);
            this.tbExternesRating.MaximumSize = new System.Drawing.Size(730, 40);
            this.tbExternesRating.Name = "tbExternesRating";
            this.tbExternesRating.Size = new System.Drawing.Size(730, 29);
            this.tbExternesRating.TabIndex = 10;
            // 
            // lblGrenzwertRating
            // 
            this.lblGrenzwertRating.Anchor = System.Windows.Forms.AnchorStyles.Left;
            this.lblGrenzwertRating.AutoSize = true;
            this.lblGrenzwertRating.Location = new System.Drawing.Point(1017, 335);
            this.lblGrenzwertRating.Margin = new System.Windows.Forms.Padding(6, 0, 6, 0);
            this.lblGrenzwertRating.Name = "lblGrenzwertRating";
            this.lblGrenzwertRating.Size = new System.Drawing.Size(161, 25);
            this.lblGrenzwertRating.TabIndex = 39;
            this.lblGrenzwertRating.Text = "Grenzwert Rating";
            // 
            // tBGrenzwertRating
            // 
            this.tBGrenzwertRating.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.tBGrenzwertRating.DataBindings.Add(new System.Windows.Forms.Binding("Text", this.bindingSource1, "GrenzwertRating", true));
            this.tBGrenzwertRating.Location = new System.Drawing.Point(1224, 333);
            this.tBGrenzwertRating.Margin = new System.Windows.Forms.Padding(2);
            this.tBGrenzwertRating.MaximumSize = new System.Drawing.Size(730, 40);
            this.tBGrenzwertRating.Name = "tBGrenzwertRating";
            this.tBGrenzwertRating.Size = new System.Drawing.Size(730, 29);
            this.tBGrenzwertRating.TabIndex = 17;
            // 
            // FormBonitaet
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(11F, 24F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.TableLayoutPanel1);
            this.Margin = new System.Windows.Forms.Padding(6);
            this.Name = "FormBonitaet";
            this.Size = new System.Drawing.Size(1960, 1060);
            this.TableLayoutPanel1.ResumeLayout(false);
            this.TableLayoutPanel1.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.bindingSource1)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.ratingDataBindingSource1)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.grundDataBindingSource)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion
        internal System.Windows.Forms.TableLayoutPanel TableLayoutPanel1;
        internal System.Windows.Forms.Label lblGerichtsstand;
        internal System.Windows.Forms.TextBox tbAbteilung;
        internal System.Windows.Forms.TextBox tbTelefon;
        internal System.Windows.Forms.Label lblDateJahresabschluss;
        internal System.Windows.Forms.TextBox tbAnalyst;
        internal System.Windows.Forms.Label lblDateRating;
        private System.Windows.Forms.CheckBox checkBoxKonsolidierung;
        private System.Windows.Forms.DateTimePicker dateRating;
        private System.Windows.Forms.DateTimePicker dateJA;
        public System.Windows.Forms.BindingSource bindingSource1;
        private System.Windows.Forms.Label lblEmpfehlung;
        private System.Windows.Forms.Label lblSicherheit;
        private System.Windows.Forms.Label lblRatingHist;
        private System.Windows.Forms.Label lblLimitart;
        private System.Windows.Forms.TextBox tbEmpfehlung;
        private System.Windows.Forms.TextBox tbSicherheit;
        private System.Windows.Forms.TextBox tbRatingHistorie;
        private System.Windows.Forms.TextBox textBox4;
        private System.Windows.Forms.Label lblKommAllg1;
        private System.Windows.Forms.Label lblKommAllg2;
        private System.Windows.Forms.TextBox tBKommCovenants;
        private System.Windows.Forms.TextBox tbKommAllg2;
        internal System.Windows.Forms.Label lblEigentümer;
        internal System.Windows.Forms.TextBox tbGerichtsstand;
        internal System.Windows.Forms.TextBox tbEigentümer;
        private System.Windows.Forms.Label lblSonderbhdlg;
        private System.Windows.Forms.Label lblZugewRating;
        private System.Windows.Forms.ComboBox boxGrund;
        private System.Windows.Forms.ComboBox boxRating;
        private System.Windows.Forms.BindingSource grundDataBindingSource;
        private System.Windows.Forms.BindingSource ratingDataBindingSource1;
        private System.Windows.Forms.Label lblKommRating;
        private System.Windows.Forms.TextBox tbKommRating;
        private System.Windows.Forms.Label lblGrenzwertEKQ;
        private System.Windows.Forms.TextBox tBGrenzwertEKQ;
        private System.Windows.Forms.Label lblGrenzwertRating;
        private System.Windows.Forms.TextBox tBGrenzwertRating;
        private System.Windows.Forms.Label lblKommCovenants;
        private System.Windows.Forms.TextBox tbKommAllg1;
        private System.Windows.Forms.DateTimePicker dateKreditprüfung;
        internal System.Windows.Forms.Label lblKreditprüfung;
        private System.Windows.Forms.Label lblAnalyst;
        private System.Windows.Forms.Label lblAbteilung;
        private System.Windows.Forms.Label lblTelefon;
        private System.Windows.Forms.Label lblGrenzwertTNW;
        private System.Windows.Forms.TextBox tbGrenzwertTNW;
        private System.Windows.Forms.Label lblExternesRating;
        private System.Windows.Forms.TextBox tbExternesRating;
    }
}
