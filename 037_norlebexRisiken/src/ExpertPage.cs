/*
 * Options page that lets the user pick one of five relevance levels. The level is read from the
 * document key "TELDAREL.Expert" when the page is built and written back under RI.Expert.Name when
 * the owning form raises ApplyClicked. OnCultureChanged retranslates the caption, the group box
 * and the five entries.
 */
using Microsoft.Win32;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using Evdavik;
using Evdavik.Aggr;
// using Evdavik.Aggr.Find;
using Evdavik.Basics;
using Evdavik.Documents;
// using Evdavik.Initializers;
using Evdavik.Properties;
// using Evdavik.Rating;
using Evdavik.BaseCtrl;
using Evdavik.Compiler;
using Evdavik.Fluctuation;
using Evdavik.Services;

namespace norlebex.Risiken
{
	public class ExpertPage : System.Windows.Forms.UserControl, ICultureChanged
	{
		protected readonly IDocument m_unt;

		private System.ComponentModel.IContainer components;
		internal System.Windows.Forms.GroupBox GroupBox4;
		internal System.Windows.Forms.ComboBox ExpertenRelevanz;

		public ExpertPage(IFormOptions form, IDocument unt)
		{
			// Erforderlich für die Windows Form-Designer-Unterstützung
			InitializeComponent();

			m_unt = unt;

			// OnApply Eventhandler einbinden
			form.ApplyClicked += new ApplyClickedHandler(OnApply);

			//Combobox
			ExpertenRelevanz.Items.Clear();
			// Replaces the designer's six items, including its blank one, with exactly five, so
			// combo index = relevance - 1.
			for( int i = 1; i <= 5; i ++  )
			  ExpertenRelevanz.Items.Add( string.Format( "Relevanz.Relevanz {0}", i ) );

			// A stored 3 selects index 2. A stored 0 gives -1, which means no selection, and a
			// value above 5 makes the setter throw.
			ExpertenRelevanz.SelectedIndex =  ( int )unt[ "TELDAREL.Expert" ] - 1;

			// translates the entries filled above
			ResourceCulture.Handle(this);
		}

		public void OnCultureChanged()
		{
			ILocalizeString trans = Central.Instance.Translator();

			Text = trans["Expert.Page.Caption"];
			GroupBox4.Text = trans["Expert.Page.Box"];

			// Assumes the five items added in the constructor are present.
			for ( int i = 0; i <= 4; i ++  )
				ExpertenRelevanz.Items[ i ] = string.Format( trans["Relevanz.Relevanz"] + " {0}", i + 1 );
		}

		/// <summary>
		/// With no selection, -1 + 1 writes 0. The bOK argument is not used.
		/// </summary>
		public void OnApply(bool bOK)
		{
			// Anzeige -> IDocument
			((IWritableDocument)m_unt).Set<int>( RI.Expert.Name, ExpertenRelevanz.SelectedIndex + 1 );
		}

		/// <summary>
		/// Bereinigung aller verwendeten Ressourcen.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Vom Komponenten-Designer generierter Code
		/// <summary>
		/// Erforderliche Methode für die Designerunterstützung - der Inhalt der Methode
		/// darf nicht mit dem Code-Editor geändert werden.
		/// </summary>
		private void InitializeComponent()
		{
			this.GroupBox4 = new System.Windows.Forms.GroupBox();
			this.ExpertenRelevanz = new System.Windows.Forms.ComboBox();
			this.GroupBox4.SuspendLayout();
			this.SuspendLayout();
			// 
			// GroupBox4
			// 
			this.GroupBox4.Controls.Add(this.ExpertenRelevanz);
			this.GroupBox4.Location = new System.Drawing.Point(8, 8);
			this.GroupBox4.Name = "GroupBox4";
			this.GroupBox4.Size = new System.Drawing.Size(200, 56);
			this.GroupBox4.TabIndex = 2;
			this.GroupBox4.TabStop = false;
			this.GroupBox4.Text = "Berücksichtigung Risiken ab ";
			// 
			// ExpertenRelevanz
			// 
			this.ExpertenRelevanz.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.ExpertenRelevanz.Items.AddRange(new object[] {
																  "Relevanz 1",
																  "Relevanz 2",
																  "Relevanz 3",
																  "Relevanz 4",
																  "Relevanz 5",
																  ""});
			this.ExpertenRelevanz.Location = new System.Drawing.Point(16, 24);
			this.ExpertenRelevanz.Name = "ExpertenRelevanz";
			this.ExpertenRelevanz.Size = new System.Drawing.Size(168, 21);
			this.ExpertenRelevanz.TabIndex = 0;
			// 
			// ExpertPage
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.Controls.Add(this.GroupBox4);
			this.Name = "ExpertPage";
			this.Size = new System.Drawing.Size(216, 76);
			this.GroupBox4.ResumeLayout(false);
			this.ResumeLayout(false);
		}
		#endregion
	}
}
