namespace norlebex.Risiken.Forms
{
    partial class PraeventiveMassnahme
    {
        private System.ComponentModel.IContainer components = null;

        protected override void Dispose( bool disposing )
        {
            if( disposing && ( components != null ) ) {
                components.Dispose();
            }
            base.Dispose( disposing );
        }

        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.LWirkungsweise = new System.Windows.Forms.GroupBox();
            this.flowLayoutPanel4 = new System.Windows.Forms.FlowLayoutPanel();
            this.Wirkung1 = new System.Windows.Forms.CheckBox();
            this.praeventiveMassnahmeBindingSource = new System.Windows.Forms.BindingSource( this.components );
            this.Wirkung2 = new System.Windows.Forms.CheckBox();
            this.Wirkung3 = new System.Windows.Forms.CheckBox();
            this.Wirkung4 = new System.Windows.Forms.CheckBox();
            this.Wirkung5 = new System.Windows.Forms.CheckBox();
            this.LStatus = new System.Windows.Forms.GroupBox();
            this.flowLayoutPanel3 = new System.Windows.Forms.FlowLayoutPanel();
            this.Status1 = new System.Windows.Forms.RadioButton();
            this.Status2 = new System.Windows.Forms.RadioButton();
            this.Status3 = new System.Windows.Forms.RadioButton();
            this.Status4 = new System.Windows.Forms.RadioButton();
            this.LArt = new System.Windows.Forms.GroupBox();
            this.flowLayoutPanel2 = new System.Windows.Forms.FlowLayoutPanel();
            this.Art1 = new System.Windows.Forms.RadioButton();
            this.Art2 = new System.Windows.Forms.RadioButton();
            this.Art3 = new System.Windows.Forms.RadioButton();
            this.Zielsetzung = new System.Windows.Forms.TextBox();
            this.LZielsetzung = new System.Windows.Forms.Label();
            this.Bezeichnung = new System.Windows.Forms.TextBox();
            this.LBezeichnung = new System.Windows.Forms.Label();
            this.wechselwirkungen = new System.Windows.Forms.TextBox();
            this.tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            this.VersicherungsBox = new norlebex.Risiken.Forms.RisikoVersicherung();
            this.tableLayoutPanel2 = new System.Windows.Forms.TableLayoutPanel();
            this.LBeschreibung = new System.Windows.Forms.Label();
            this.tableLayoutPanel4 = new System.Windows.Forms.TableLayoutPanel();
            this.AttachmentControl1 = new Evdavik.Attachments.AttachmentControl();
            this.massnahmeDetails1 = new norlebex.Risiken.Forms.MassnahmeDetails();
            this.LWirkungsweise.SuspendLayout();
            this.flowLayoutPanel4.SuspendLayout();
            ( (System.ComponentModel.ISupportInitialize)( this.praeventiveMassnahmeBindingSource ) ).BeginInit();
            this.LStatus.SuspendLayout();
            this.flowLayoutPanel3.SuspendLayout();
            this.LArt.SuspendLayout();
            this.flowLayoutPanel2.SuspendLayout();
            this.tableLayoutPanel1.SuspendLayout();
            this.tableLayoutPanel2.SuspendLayout();
            this.tableLayoutPanel4.SuspendLayout();
            this.SuspendLayout();
            // 
            // LWirkungsweise
            // 
            this.LWirkungsweise.Anchor = ( (System.Windows.Forms.AnchorStyles)( ( ( System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom ) | System.Windows.Forms.AnchorStyles.Left ) ) );
            this.LWirkungsweise.AutoSize = true;
            this.LWirkungsweise.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.LWirkungsweise.BackColor = System.Drawing.Color.Transparent;
            this.LWirkungsweise.Controls.Add( this.flowLayoutPanel4 );
            this.LWirkungsweise.Location = new System.Drawing.Point( 459, 6 );
            this.LWirkungsweise.Margin = new System.Windows.Forms.Padding( 6 );
            this.LWirkungsweise.Name = "LWirkungsweise";
            this.LWirkungsweise.Padding = new System.Windows.Forms.Padding( 6 );
            this.LWirkungsweise.Size = new System.Drawing.Size( 233, 356 );
            this.LWirkungsweise.TabIndex = 5;
            this.LWirkungsweise.TabStop = false;
            this.LWirkungsweise.Text = "Wirkungsweise";
            // 
            // flowLayoutPanel4
            // 
            this.flowLayoutPanel4.AutoSize = true;
            this.flowLayoutPanel4.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.flowLayoutPanel4.Controls.Add( this.Wirkung1 );
            this.flowLayoutPanel4.Controls.Add( this.Wirkung2 );
            this.flowLayoutPanel4.Controls.Add( this.Wirkung3 );
            this.flowLayoutPanel4.Controls.Add( this.Wirkung4 );
            this.flowLayoutPanel4.Controls.Add( this.Wirkung5 );
            this.flowLayoutPanel4.Dock = System.Windows.Forms.DockStyle.Fill;
            this.flowLayoutPanel4.FlowDirection = System.Windows.Forms.FlowDirection.TopDown;
            this.flowLayoutPanel4.Location = new System.Drawing.Point( 6, 30 );
            this.flowLayoutPanel4.Margin = new System.Windows.Forms.Padding( 6 );
            this.flowLayoutPanel4.Name = "flowLayoutPanel4";
            this.flowLayoutPanel4.Size = new System.Drawing.Size( 221, 320 );
            this.flowLayoutPanel4.TabIndex = 6;
            this.flowLayoutPanel4.WrapContents = false;
            // 
            // Wirkung1
            // 
            this.Wirkung1.AutoSize = true;
            this.Wirkung1.DataBindings.Add( new System.Windows.Forms.Binding( "Checked", this.praeventiveMassnahmeBindingSource, "vermeiden", true, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged ) );
            this.Wirkung1.Location = new System.Drawing.Point( 6, 2 );
            this.Wirkung1.Margin = new System.Windows.Forms.Padding( 6, 2, 6, 2 );
            this.Wirkung1.Name = "Wirkung1";
            this.Wirkung1.Size = new System.Drawing.Size( 144, 29 );
            this.Wirkung1.TabIndex = 1;
            this.Wirkung1.Text = "vermeiden";
            // 
            // praeventiveMassnahmeBindingSource
            // 
            this.praeventiveMassnahmeBindingSource.DataSource = typeof( teldarel.data.PraeventiveMassnahme );
            // 
            // Wirkung2
            // 
            this.Wirkung2.AutoSize = true;
            this.Wirkung2.DataBindings.Add( new System.Windows.Forms.Binding( "Checked", this.praeventiveMassnahmeBindingSource, "reduzieren", true, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged ) );
            this.Wirkung2.Location = new System.Drawing.Point( 6, 35 );
            this.Wirkung2.Margin = new System.Windows.Forms.Padding( 6, 2, 6, 2 );
            this.Wirkung2.Name = "Wirkung2";
            this.Wirkung2.Size = new System.Drawing.Size( 146, 29 );
            this.Wirkung2.TabIndex = 2;
            this.Wirkung2.Text = "reduzieren";
            // 
            // Wirkung3
            // 
            this.Wirkung3.AutoSize = true;
            this.Wirkung3.DataBindings.Add( new System.Windows.Forms.Binding( "Checked", this.praeventiveMassnahmeBindingSource, "begrenzen", true, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged ) );
            this.Wirkung3.Location = new System.Drawing.Point( 6, 68 );
            this.Wirkung3.Margin = new System.Windows.Forms.Padding( 6, 2, 6, 2 );
            this.Wirkung3.Name = "Wirkung3";
            this.Wirkung3.Size = new System.Drawing.Size( 146, 29 );
            this.Wirkung3.TabIndex = 3;
            this.Wirkung3.Text = "begrenzen";
            // 
            // Wirkung4
            // 
            this.Wirkung4.AutoSize = true;
            this.Wirkung4.DataBindings.Add( new System.Windows.Forms.Binding( "Checked", this.praeventiveMassnahmeBindingSource, "ueberwaelzen", true, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged ) );
            this.Wirkung4.Location = new System.Drawing.Point( 6, 101 );
            this.Wirkung4.Margin = new System.Windows.Forms.Padding( 6, 2, 6, 2 );
            this.Wirkung4.Name = "Wirkung4";
            this.Wirkung4.Size = new System.Drawing.Size( 154, 29 );
            this.Wirkung4.TabIndex = 4;
            this.Wirkung4.Text = "überwälzen";
            // 
            // Wirkung5
            // 
            this.Wirkung5.AutoSize = true;
            this.Wirkung5.DataBindings.Add( new System.Windows.Forms.Binding( "Checked", this.praeventiveMassnahmeBindingSource, "nichtabsicherbar", true, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged ) );
            this.Wirkung5.Location = new System.Drawing.Point( 6, 134 );
            this.Wirkung5.Margin = new System.Windows.Forms.Padding( 6, 2, 6, 2 );
            this.Wirkung5.Name = "Wirkung5";
            this.Wirkung5.Size = new System.Drawing.Size( 209, 29 );
            this.Wirkung5.TabIndex = 5;
            this.Wirkung5.Text = "nicht absicherbar";
            // 
            // LStatus
            // 
            this.LStatus.Anchor = ( (System.Windows.Forms.AnchorStyles)( ( ( System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom ) | System.Windows.Forms.AnchorStyles.Left ) ) );
            this.LStatus.AutoSize = true;
            this.LStatus.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.LStatus.BackColor = System.Drawing.Color.Transparent;
            this.LStatus.Controls.Add( this.flowLayoutPanel3 );
            this.LStatus.Location = new System.Drawing.Point( 212, 6 );
            this.LStatus.Margin = new System.Windows.Forms.Padding( 6 );
            this.LStatus.Name = "LStatus";
            this.LStatus.Padding = new System.Windows.Forms.Padding( 6 );
            this.LStatus.Size = new System.Drawing.Size( 235, 356 );
            this.LStatus.TabIndex = 48;
            this.LStatus.TabStop = false;
            this.LStatus.Text = "Status";
            // 
            // flowLayoutPanel3
            // 
            this.flowLayoutPanel3.AutoSize = true;
            this.flowLayoutPanel3.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.flowLayoutPanel3.Controls.Add( this.Status1 );
            this.flowLayoutPanel3.Controls.Add( this.Status2 );
            this.flowLayoutPanel3.Controls.Add( this.Status3 );
            this.flowLayoutPanel3.Controls.Add( this.Status4 );
            this.flowLayoutPanel3.Dock = System.Windows.Forms.DockStyle.Fill;
            this.flowLayoutPanel3.FlowDirection = System.Windows.Forms.FlowDirection.TopDown;
            this.flowLayoutPanel3.Location = new System.Drawing.Point( 6, 30 );
            this.flowLayoutPanel3.Margin = new System.Windows.Forms.Padding( 6 );
            this.flowLayoutPanel3.Name = "flowLayoutPanel3";
            this.flowLayoutPanel3.Size = new System.Drawing.Size( 223, 320 );
            this.flowLayoutPanel3.TabIndex = 4;
            this.flowLayoutPanel3.WrapContents = false;
            // 
            // Status1
            // 
            this.Status1.AutoSize = true;
            this.Status1.Location = new System.Drawing.Point( 6, 2 );
            this.Status1.Margin = new System.Windows.Forms.Padding( 6, 2, 6, 2 );
            this.Status1.Name = "Status1";
            this.Status1.Size = new System.Drawing.Size( 145, 29 );
            this.Status1.TabIndex = 0;
            this.Status1.TabStop = true;
            this.Status1.Text = "vorhanden";
            this.Status1.CheckedChanged += new System.EventHandler( this.Status1_CheckedChanged );
            // 
            // Status2
            // 
            this.Status2.AutoSize = true;
            this.Status2.Location = new System.Drawing.Point( 6, 35 );
            this.Status2.Margin = new System.Windows.Forms.Padding( 6, 2, 6, 2 );
            this.Status2.Name = "Status2";
            this.Status2.Size = new System.Drawing.Size( 170, 29 );
            this.Status2.TabIndex = 1;
            this.Status2.Text = "in Einführung";
            // 
            // Status3
            // 
            this.Status3.AutoSize = true;
            this.Status3.Location = new System.Drawing.Point( 6, 68 );
            this.Status3.Margin = new System.Windows.Forms.Padding( 6, 2, 6, 2 );
            this.Status3.Name = "Status3";
            this.Status3.Size = new System.Drawing.Size( 211, 29 );
            this.Status3.TabIndex = 2;
            this.Status3.Text = "konkrete Planung";
            // 
            // Status4
            // 
            this.Status4.AutoSize = true;
            this.Status4.Location = new System.Drawing.Point( 6, 101 );
            this.Status4.Margin = new System.Windows.Forms.Padding( 6, 2, 6, 2 );
            this.Status4.Name = "Status4";
            this.Status4.Size = new System.Drawing.Size( 144, 29 );
            this.Status4.TabIndex = 3;
            this.Status4.Text = "angedacht";
            // 
            // LArt
            // 
            this.LArt.Anchor = ( (System.Windows.Forms.AnchorStyles)( ( ( System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom ) | System.Windows.Forms.AnchorStyles.Left ) ) );
            this.LArt.AutoSize = true;
            this.LArt.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.LArt.BackColor = System.Drawing.Color.Transparent;
            this.LArt.Controls.Add( this.flowLayoutPanel2 );
            this.LArt.Location = new System.Drawing.Point( 6, 6 );
            this.LArt.Margin = new System.Windows.Forms.Padding( 6 );
            this.LArt.Name = "LArt";
            this.LArt.Padding = new System.Windows.Forms.Padding( 6 );
            this.LArt.Size = new System.Drawing.Size( 194, 356 );
            this.LArt.TabIndex = 47;
            this.LArt.TabStop = false;
            this.LArt.Text = "Art";
            // 
            // flowLayoutPanel2
            // 
            this.flowLayoutPanel2.AutoSize = true;
            this.flowLayoutPanel2.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.flowLayoutPanel2.Controls.Add( this.Art1 );
            this.flowLayoutPanel2.Controls.Add( this.Art2 );
            this.flowLayoutPanel2.Controls.Add( this.Art3 );
            this.flowLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Fill;
            this.flowLayoutPanel2.FlowDirection = System.Windows.Forms.FlowDirection.TopDown;
            this.flowLayoutPanel2.Location = new System.Drawing.Point( 6, 30 );
            this.flowLayoutPanel2.Margin = new System.Windows.Forms.Padding( 6 );
            this.flowLayoutPanel2.Name = "flowLayoutPanel2";
            this.flowLayoutPanel2.Size = new System.Drawing.Size( 182, 320 );
            this.flowLayoutPanel2.TabIndex = 3;
            this.flowLayoutPanel2.WrapContents = false;
            // 
            // Art1
            // 
            this.Art1.AutoSize = true;
            this.Art1.Location = new System.Drawing.Point( 6, 2 );
            this.Art1.Margin = new System.Windows.Forms.Padding( 6, 2, 6, 2 );
            this.Art1.Name = "Art1";
            this.Art1.Size = new System.Drawing.Size( 144, 29 );
            this.Art1.TabIndex = 0;
            this.Art1.TabStop = true;
            this.Art1.Text = "mit Projekt";
            this.Art1.CheckedChanged += new System.EventHandler( this.Art1_CheckedChanged_1 );
            // 
            // Art2
            // 
            this.Art2.AutoSize = true;
            this.Art2.Location = new System.Drawing.Point( 6, 35 );
            this.Art2.Margin = new System.Windows.Forms.Padding( 6, 2, 6, 2 );
            this.Art2.Name = "Art2";
            this.Art2.Size = new System.Drawing.Size( 164, 29 );
            this.Art2.TabIndex = 1;
            this.Art2.Text = "ohne Projekt";
            this.Art2.CheckedChanged += new System.EventHandler( this.Art2_CheckedChanged );
            // 
            // Art3
            // 
            this.Art3.AutoSize = true;
            this.Art3.Location = new System.Drawing.Point( 6, 68 );
            this.Art3.Margin = new System.Windows.Forms.Padding( 6, 2, 6, 2 );
            this.Art3.Name = "Art3";
            this.Art3.Size = new System.Drawing.Size( 170, 29 );
            this.Art3.TabIndex = 2;
            this.Art3.Text = "Versicherung";
            this.Art3.CheckedChanged += new System.EventHandler( this.Art3_CheckedChanged );
            // 
            // Zielsetzung
            // 
            this.Zielsetzung.Anchor = ( (System.Windows.Forms.AnchorStyles)( ( ( System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left ) | System.Windows.Forms.AnchorStyles.Right ) ) );
            this.Zielsetzung.DataBindings.Add( new System.Windows.Forms.Binding( "Text", this.praeventiveMassnahmeBindingSource, "zielsetzung", true ) );
            this.Zielsetzung.Location = new System.Drawing.Point( 206, 37 );
            this.Zielsetzung.Margin = new System.Windows.Forms.Padding( 6, 2, 6, 2 );
            this.Zielsetzung.Name = "Zielsetzung";
            this.Zielsetzung.Size = new System.Drawing.Size( 1442, 31 );
            this.Zielsetzung.TabIndex = 2;
            // 
            // LZielsetzung
            // 
            this.LZielsetzung.BackColor = System.Drawing.Color.Transparent;
            this.LZielsetzung.Location = new System.Drawing.Point( 6, 35 );
            this.LZielsetzung.Margin = new System.Windows.Forms.Padding( 6, 0, 6, 0 );
            this.LZielsetzung.Name = "LZielsetzung";
            this.LZielsetzung.Size = new System.Drawing.Size( 188, 31 );
            this.LZielsetzung.TabIndex = 49;
            this.LZielsetzung.Text = "Zielsetzung";
            // 
            // Bezeichnung
            // 
            this.Bezeichnung.Anchor = ( (System.Windows.Forms.AnchorStyles)( ( ( System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left ) | System.Windows.Forms.AnchorStyles.Right ) ) );
            this.Bezeichnung.DataBindings.Add( new System.Windows.Forms.Binding( "Text", this.praeventiveMassnahmeBindingSource, "bezeichnung_x", true, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged ) );
            this.Bezeichnung.Location = new System.Drawing.Point( 206, 2 );
            this.Bezeichnung.Margin = new System.Windows.Forms.Padding( 6, 2, 6, 2 );
            this.Bezeichnung.Name = "Bezeichnung";
            this.Bezeichnung.Size = new System.Drawing.Size( 1442, 31 );
            this.Bezeichnung.TabIndex = 1;
            // 
            // LBezeichnung
            // 
            this.LBezeichnung.BackColor = System.Drawing.Color.Transparent;
            this.LBezeichnung.Location = new System.Drawing.Point( 6, 0 );
            this.LBezeichnung.Margin = new System.Windows.Forms.Padding( 6, 0, 6, 0 );
            this.LBezeichnung.Name = "LBezeichnung";
            this.LBezeichnung.Size = new System.Drawing.Size( 188, 31 );
            this.LBezeichnung.TabIndex = 46;
            this.LBezeichnung.Text = "Bezeichnung";
            // 
            // wechselwirkungen
            // 
            this.wechselwirkungen.AcceptsReturn = true;
            this.wechselwirkungen.Anchor = ( (System.Windows.Forms.AnchorStyles)( ( ( ( System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom ) | System.Windows.Forms.AnchorStyles.Left ) | System.Windows.Forms.AnchorStyles.Right ) ) );
            this.wechselwirkungen.Location = new System.Drawing.Point( 6, 469 );
            this.wechselwirkungen.Margin = new System.Windows.Forms.Padding( 6 );
            this.wechselwirkungen.MinimumSize = new System.Drawing.Size( 196, 42 );
            this.wechselwirkungen.Multiline = true;
            this.wechselwirkungen.Name = "wechselwirkungen";
            this.wechselwirkungen.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
            this.wechselwirkungen.Size = new System.Drawing.Size( 1642, 180 );
            this.wechselwirkungen.TabIndex = 7;
            this.wechselwirkungen.Validated += new System.EventHandler( this.wechselwirkungen_Validated );
            // 
            // tableLayoutPanel1
            // 
            this.tableLayoutPanel1.AutoSize = true;
            this.tableLayoutPanel1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.tableLayoutPanel1.ColumnCount = 1;
            this.tableLayoutPanel1.ColumnStyles.Add( new System.Windows.Forms.ColumnStyle( System.Windows.Forms.SizeType.Percent, 100F ) );
            this.tableLayoutPanel1.Controls.Add( this.VersicherungsBox, 0, 5 );
            this.tableLayoutPanel1.Controls.Add( this.tableLayoutPanel2, 0, 0 );
            this.tableLayoutPanel1.Controls.Add( this.LBeschreibung, 0, 2 );
            this.tableLayoutPanel1.Controls.Add( this.tableLayoutPanel4, 0, 1 );
            this.tableLayoutPanel1.Controls.Add( this.wechselwirkungen, 0, 3 );
            this.tableLayoutPanel1.Controls.Add( this.massnahmeDetails1, 0, 4 );
            this.tableLayoutPanel1.Location = new System.Drawing.Point( 0, 0 );
            this.tableLayoutPanel1.Margin = new System.Windows.Forms.Padding( 6 );
            this.tableLayoutPanel1.Name = "tableLayoutPanel1";
            this.tableLayoutPanel1.RowCount = 6;
            this.tableLayoutPanel1.RowStyles.Add( new System.Windows.Forms.RowStyle() );
            this.tableLayoutPanel1.RowStyles.Add( new System.Windows.Forms.RowStyle() );
            this.tableLayoutPanel1.RowStyles.Add( new System.Windows.Forms.RowStyle() );
            this.tableLayoutPanel1.RowStyles.Add( new System.Windows.Forms.RowStyle( System.Windows.Forms.SizeType.Absolute, 192F ) );
            this.tableLayoutPanel1.RowStyles.Add( new System.Windows.Forms.RowStyle() );
            this.tableLayoutPanel1.RowStyles.Add( new System.Windows.Forms.RowStyle() );
            this.tableLayoutPanel1.Size = new System.Drawing.Size( 1654, 1097 );
            this.tableLayoutPanel1.TabIndex = 57;
            // 
            // VersicherungsBox
            // 
            this.VersicherungsBox.AutoSize = true;
            this.VersicherungsBox.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.VersicherungsBox.BackColor = System.Drawing.Color.White;
            this.VersicherungsBox.DataBindings.Add( new System.Windows.Forms.Binding( "Tag", this.praeventiveMassnahmeBindingSource, "versicherung", true ) );
            this.VersicherungsBox.DataBindings.Add( new System.Windows.Forms.Binding( "SelectedVersicherung", this.praeventiveMassnahmeBindingSource, "versicherung", true ) );
            this.VersicherungsBox.ForeColor = System.Drawing.Color.Black;
            this.VersicherungsBox.Location = new System.Drawing.Point( 12, 997 );
            this.VersicherungsBox.Margin = new System.Windows.Forms.Padding( 12 );
            this.VersicherungsBox.Name = "VersicherungsBox";
            this.VersicherungsBox.SelectedVersicherung = -1;
            this.VersicherungsBox.Size = new System.Drawing.Size( 832, 88 );
            this.VersicherungsBox.TabIndex = 9;
            // 
            // tableLayoutPanel2
            // 
            this.tableLayoutPanel2.Anchor = ( (System.Windows.Forms.AnchorStyles)( ( ( System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left ) | System.Windows.Forms.AnchorStyles.Right ) ) );
            this.tableLayoutPanel2.AutoSize = true;
            this.tableLayoutPanel2.ColumnCount = 2;
            this.tableLayoutPanel2.ColumnStyles.Add( new System.Windows.Forms.ColumnStyle() );
            this.tableLayoutPanel2.ColumnStyles.Add( new System.Windows.Forms.ColumnStyle( System.Windows.Forms.SizeType.Percent, 100F ) );
            this.tableLayoutPanel2.Controls.Add( this.LBezeichnung, 0, 0 );
            this.tableLayoutPanel2.Controls.Add( this.LZielsetzung, 0, 1 );
            this.tableLayoutPanel2.Controls.Add( this.Bezeichnung, 1, 0 );
            this.tableLayoutPanel2.Controls.Add( this.Zielsetzung, 1, 1 );
            this.tableLayoutPanel2.Location = new System.Drawing.Point( 0, 0 );
            this.tableLayoutPanel2.Margin = new System.Windows.Forms.Padding( 0 );
            this.tableLayoutPanel2.Name = "tableLayoutPanel2";
            this.tableLayoutPanel2.RowCount = 2;
            this.tableLayoutPanel2.RowStyles.Add( new System.Windows.Forms.RowStyle() );
            this.tableLayoutPanel2.RowStyles.Add( new System.Windows.Forms.RowStyle() );
            this.tableLayoutPanel2.RowStyles.Add( new System.Windows.Forms.RowStyle( System.Windows.Forms.SizeType.Absolute, 38F ) );
            this.tableLayoutPanel2.Size = new System.Drawing.Size( 1654, 70 );
            this.tableLayoutPanel2.TabIndex = 0;
            // 
            // LBeschreibung
            // 
            this.LBeschreibung.AutoSize = true;
            this.LBeschreibung.Location = new System.Drawing.Point( 6, 438 );
            this.LBeschreibung.Margin = new System.Windows.Forms.Padding( 6, 0, 6, 0 );
            this.LBeschreibung.Name = "LBeschreibung";
            this.LBeschreibung.Size = new System.Drawing.Size( 373, 25 );
            this.LBeschreibung.TabIndex = 2;
            this.LBeschreibung.Text = "Beschreibung und Wechselwirkungen";
            // 
            // tableLayoutPanel4
            // 
            this.tableLayoutPanel4.Anchor = ( (System.Windows.Forms.AnchorStyles)( ( ( ( System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom ) | System.Windows.Forms.AnchorStyles.Left ) | System.Windows.Forms.AnchorStyles.Right ) ) );
            this.tableLayoutPanel4.AutoSize = true;
            this.tableLayoutPanel4.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.tableLayoutPanel4.ColumnCount = 4;
            this.tableLayoutPanel4.ColumnStyles.Add( new System.Windows.Forms.ColumnStyle() );
            this.tableLayoutPanel4.ColumnStyles.Add( new System.Windows.Forms.ColumnStyle() );
            this.tableLayoutPanel4.ColumnStyles.Add( new System.Windows.Forms.ColumnStyle() );
            this.tableLayoutPanel4.ColumnStyles.Add( new System.Windows.Forms.ColumnStyle( System.Windows.Forms.SizeType.Percent, 100F ) );
            this.tableLayoutPanel4.Controls.Add( this.AttachmentControl1, 3, 0 );
            this.tableLayoutPanel4.Controls.Add( this.LWirkungsweise, 2, 0 );
            this.tableLayoutPanel4.Controls.Add( this.LStatus, 1, 0 );
            this.tableLayoutPanel4.Controls.Add( this.LArt, 0, 0 );
            this.tableLayoutPanel4.Location = new System.Drawing.Point( 0, 70 );
            this.tableLayoutPanel4.Margin = new System.Windows.Forms.Padding( 0 );
            this.tableLayoutPanel4.Name = "tableLayoutPanel4";
            this.tableLayoutPanel4.RowCount = 1;
            this.tableLayoutPanel4.RowStyles.Add( new System.Windows.Forms.RowStyle() );
            this.tableLayoutPanel4.RowStyles.Add( new System.Windows.Forms.RowStyle( System.Windows.Forms.SizeType.Absolute, 368F ) );
            this.tableLayoutPanel4.Size = new System.Drawing.Size( 1654, 368 );
            this.tableLayoutPanel4.TabIndex = 58;
            // 
            // AttachmentControl1
            // 
            this.AttachmentControl1.BackColor = System.Drawing.Color.Transparent;
            this.AttachmentControl1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.AttachmentControl1.Location = new System.Drawing.Point( 704, 6 );
            this.AttachmentControl1.Margin = new System.Windows.Forms.Padding( 6 );
            this.AttachmentControl1.Name = "AttachmentControl1";
            this.AttachmentControl1.Size = new System.Drawing.Size( 944, 356 );
            this.AttachmentControl1.TabIndex = 6;
            this.AttachmentControl1.DialogClosed += new Evdavik.Attachments.AttachmentControl.DialogClosedEventHandler( this.AttachmentControl1_DialogClosed );
            // 
            // massnahmeDetails1
            // 
            this.massnahmeDetails1.Anchor = ( (System.Windows.Forms.AnchorStyles)( ( ( ( System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom ) | System.Windows.Forms.AnchorStyles.Left ) | System.Windows.Forms.AnchorStyles.Right ) ) );
            this.massnahmeDetails1.AutoSize = true;
            this.massnahmeDetails1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.massnahmeDetails1.Location = new System.Drawing.Point( 12, 667 );
            this.massnahmeDetails1.Margin = new System.Windows.Forms.Padding( 12 );
            this.massnahmeDetails1.Name = "massnahmeDetails1";
            this.massnahmeDetails1.Size = new System.Drawing.Size( 1630, 306 );
            this.massnahmeDetails1.TabIndex = 8;
            // 
            // PraeventiveMassnahme
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF( 12F, 25F );
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.AutoSize = true;
            this.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.Controls.Add( this.tableLayoutPanel1 );
            this.Margin = new System.Windows.Forms.Padding( 6 );
            this.Name = "PraeventiveMassnahme";
            this.Size = new System.Drawing.Size( 1660, 1103 );
            this.LWirkungsweise.ResumeLayout( false );
            this.LWirkungsweise.PerformLayout();
            this.flowLayoutPanel4.ResumeLayout( false );
            this.flowLayoutPanel4.PerformLayout();
            ( (System.ComponentModel.ISupportInitialize)( this.praeventiveMassnahmeBindingSource ) ).EndInit();
            this.LStatus.ResumeLayout( false );
            this.LStatus.PerformLayout();
            this.flowLayoutPanel3.ResumeLayout( false );
            this.flowLayoutPanel3.PerformLayout();
            this.LArt.ResumeLayout( false );
            this.LArt.PerformLayout();
            this.flowLayoutPanel2.ResumeLayout( false );
            this.flowLayoutPanel2.PerformLayout();
            this.tableLayoutPanel1.ResumeLayout( false );
            this.tableLayoutPanel1.PerformLayout();
            this.tableLayoutPanel2.ResumeLayout( false );
            this.tableLayoutPanel2.PerformLayout();
            this.tableLayoutPanel4.ResumeLayout( false );
            this.tableLayoutPanel4.PerformLayout();
            this.ResumeLayout( false );
            this.PerformLayout();
        }

        internal System.Windows.Forms.GroupBox LWirkungsweise;
        internal System.Windows.Forms.CheckBox Wirkung5;
        internal System.Windows.Forms.CheckBox Wirkung4;
        internal System.Windows.Forms.CheckBox Wirkung3;
        internal System.Windows.Forms.CheckBox Wirkung2;
        internal System.Windows.Forms.CheckBox Wirkung1;
        internal System.Windows.Forms.GroupBox LStatus;
        internal System.Windows.Forms.RadioButton Status4;
        internal System.Windows.Forms.RadioButton Status3;
        internal System.Windows.Forms.RadioButton Status2;
        internal System.Windows.Forms.RadioButton Status1;
        internal System.Windows.Forms.GroupBox LArt;
        internal System.Windows.Forms.RadioButton Art2;
        internal System.Windows.Forms.RadioButton Art1;
        internal System.Windows.Forms.TextBox Zielsetzung;
        internal System.Windows.Forms.Label LZielsetzung;
        internal System.Windows.Forms.TextBox Bezeichnung;
        internal System.Windows.Forms.Label LBezeichnung;
        internal System.Windows.Forms.TextBox wechselwirkungen;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel1;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel2;
        private System.Windows.Forms.Label LBeschreibung;
        private System.Windows.Forms.FlowLayoutPanel flowLayoutPanel2;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel4;
        private System.Windows.Forms.FlowLayoutPanel flowLayoutPanel3;
        private System.Windows.Forms.FlowLayoutPanel flowLayoutPanel4;
        private MassnahmeDetails massnahmeDetails1;
        private RisikoVersicherung VersicherungsBox;
        private System.Windows.Forms.BindingSource praeventiveMassnahmeBindingSource;
        private Evdavik.Attachments.AttachmentControl AttachmentControl1;
        internal System.Windows.Forms.RadioButton Art3;
    }
}
