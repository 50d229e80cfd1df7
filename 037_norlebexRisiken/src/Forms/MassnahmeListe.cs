/*
 * Lists the preventive measures of a bound collection, keeping list box row i aligned with
 * collection element i, and pushes the selected measure into the Editor control, which is hidden
 * when nothing is selected. A subscription to each measure's PropertyChanged keeps its row text in
 * step with name changes. Vorschlaege fills a combo box with the preventive measures of the
 * catalogue entry for a risk. KatalogButton_Click copies the chosen suggestion into a new measure
 * at the end of the collection, so Vorschlaege must have run first.
 */
using System;

using Evdavik;
using Evdavik.Basics;
using Evdavik.Services;

namespace norlebex.Risiken.Forms
{
	public partial class MassnahmeListe : System.Windows.Forms.UserControl, ICultureChanged
	{
		/// <summary>
		/// Every add or remove touches this collection and the list box at the same index, which is
		/// how rows map back to measures.
		/// </summary>
		private teldarel.data.PraeventiveMassnahmen m_Massnahmen;
		/// <summary>
		/// Kept from Vorschlaege so KatalogButton_Click can walk the same measures again and map
		/// the combo index back to one of them.
		/// </summary>
		private teldarel.data.Katalogrisiko m_katalog;
		/// <summary>
		/// While true, UpdateSelection does nothing, so a selection event raised while a row's text
		/// is replaced does not re-push the measure into the Editor.
		/// </summary>
		protected bool m_LockUpdate;
		
		public MassnahmeListe()
		{
			InitializeComponent();
			ResourceCulture.Handle(this);
		}
		public void OnCultureChanged()
		{
			ILocalizeString Loc = _CentralServices.Translator( Central.Instance );
			ButtonNew.Text = Loc["Massnahmen.neu"];
			KatalogBox.Text = Loc["Massnahmen.Vorschlaege"];
			KatalogButton.Text = Loc["Massnahmen.Use"];
		}
		public PraeventiveMassnahme Editor { get; set; }

		public teldarel.data.PraeventiveMassnahmen Massnahmen
		{
			get { return m_Massnahmen; }
			set {
				// Unsubscribing from the old measures first stops them from rewriting rows that
				// now belong to another collection.
				if( m_Massnahmen != null && m_Massnahmen.list != null )
				{
					foreach( var m in m_Massnahmen.list )
					{
						m.PropertyChanged -= OnMassnahmePropertyChanged;
					}
				}
				m_Massnahmen = value;
				ListBoxMassnahmen.Items.Clear();
				if( m_Massnahmen != null && m_Massnahmen.list != null )
				{
					foreach( var m in m_Massnahmen.list )
					{
						// A measure without a name (as the catalogue's risks bring them) is listed as an empty entry: the list takes no null.
						ListBoxMassnahmen.Items.Add(m.bezeichnung ?? "");
						m.PropertyChanged += OnMassnahmePropertyChanged;
					}
				}
				// An empty collection gives index -1, so UpdateSelection hides the Editor instead
				// of indexing the collection.
				if( ListBoxMassnahmen.Items.Count > 0 ) ListBoxMassnahmen.SelectedIndex = 0;
				else ListBoxMassnahmen.SelectedIndex = -1;
				UpdateSelection();
			}
		}
		public int SelectedMassnahme
		{
			get { return ListBoxMassnahmen.SelectedIndex; }
			set {
				// Values at or beyond the row count are ignored while UpdateSelection still runs;
				// with 3 rows, setting 5 keeps the current selection.
				if( value < ListBoxMassnahmen.Items.Count )
				{
					ListBoxMassnahmen.SelectedIndex = value;
				}
				UpdateSelection();
			}
		}

		/// <summary>
		/// Create new measure and add to list
		/// </summary>
		/// <param name="sender"></param>
		private void ButtonNew_Click(object sender, EventArgs e)
		{
			var m = new teldarel.data.PraeventiveMassnahme();
			// Appending to the collection and the list box together keeps their indices equal.
			m_Massnahmen.Add( m );
			m.PropertyChanged += OnMassnahmePropertyChanged;
			ListBoxMassnahmen.Items.Add( m.bezeichnung );

			ListBoxMassnahmen.SelectedIndex = ListBoxMassnahmen.Items.Count - 1;
			UpdateSelection();
		}
		/// <summary>
		/// Remove selected measure
		/// </summary>
		/// <param name="sender"></param>
		private void ButtonDelete_Click(object sender, EventArgs e)
		{
			int index = ListBoxMassnahmen.SelectedIndex;
			if( index >= 0 )
			{
				m_Massnahmen[index].PropertyChanged -= OnMassnahmePropertyChanged;
				m_Massnahmen.RemoveAt( index );
				// If a row follows, the same index now selects it; deleting row 1 of 3 selects the
				// former row 2.
				ListBoxMassnahmen.Items.RemoveAt( index );
				// Link back Selection to editor
				if( index < ListBoxMassnahmen.Items.Count )
				{
					ListBoxMassnahmen.SelectedIndex = index;
					UpdateSelection();
				}
			}
		}
		/// <summary>
		/// Link to changed selection as target of the Editor.
		/// </summary>
		/// <param name="sender"></param>
		private void ListBoxMassnahmen_SelectedIndexChanged(object sender, EventArgs e)
		{
			UpdateSelection();
		}
		/// <summary>
		/// Update current selection with editor.
		/// </summary>
		private void UpdateSelection()
		{
			if( Editor != null && !m_LockUpdate)
			{
				if( ListBoxMassnahmen.SelectedIndex < 0 )
				{
					Editor.Visible = false;
				}
				else
				{
					Editor.Visible = true;
					Editor.Massnahme = m_Massnahmen[ListBoxMassnahmen.SelectedIndex];
				}
			}
		}
		/// <summary>
		/// Called when PropertyChanged is fired only update the name.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="args"></param>
		private void OnMassnahmePropertyChanged( object sender, System.ComponentModel.PropertyChangedEventArgs args )
		{
			if( args.PropertyName == "bezeichnung" )
			{
				// The position in the collection doubles as the row index; a sender not found
				// there gives -1 and is ignored.
				int index = m_Massnahmen.IndexOf( sender as teldarel.data.PraeventiveMassnahme );
				if( index >= 0 )
				{
					m_LockUpdate = true;
					ListBoxMassnahmen.Items[index] = (sender as teldarel.data.PraeventiveMassnahme).bezeichnung;
					m_LockUpdate = false;
				}
			}
		}
		/// <summary>
		/// Provide catalogue suggenstions.
		/// </summary>
		/// <param name="risk"></param>
		public void Vorschlaege(teldarel.data.Risiko risk)
		{
			m_katalog = _CentralServices.Catalog( Central.Instance ).RisikoKategorien().FromKatalog( risk );
			bool bKat = false;
			KatalogList.Items.Clear();
			if( m_katalog != null && m_katalog.massnahmen != null )
			{
				foreach( var m in m_katalog.massnahmen )
				{
					// Only preventive catalogue measures are offered, and the box is shown and
					// enabled only if at least one exists.
					if( !m.praeventiv ) continue;
					bKat = true;
					KatalogList.Items.Add( m.bezeichnung_x );
					KatalogList.SelectedIndex = 0;
				}
			}
			KatalogBox.Visible = bKat;
			KatalogBox.Enabled = bKat;
		}
		/// <summary>
		/// User wants to use a suggested measure.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void KatalogButton_Click(object sender, EventArgs e)
		{
			int count = 0;
			if( m_katalog != null && m_katalog.massnahmen != null )
			{
				foreach( var m in m_katalog.massnahmen )
				{
					// count advances only on preventive measures, the same filter as Vorschlaege,
					// so it matches the combo index; with catalogue [A preventive, B not, C
					// preventive], index 1 picks C.
					if( !m.praeventiv ) continue;
					if( count == KatalogList.SelectedIndex )
					{
						var mn = new teldarel.data.PraeventiveMassnahme();
						// Only the name, goal and interaction fields are copied from the
						// suggestion.
						mn.bezeichnung_x = m.bezeichnung_x;
						mn.zielsetzung = m.zielsetzung;
						mn.wechselwirkungen = m.wechselwirkungen;

						m_Massnahmen.Add( mn );
						mn.PropertyChanged += OnMassnahmePropertyChanged;
						ListBoxMassnahmen.Items.Add( mn.bezeichnung );

						ListBoxMassnahmen.SelectedIndex = m_Massnahmen.count - 1;
						UpdateSelection();
						break;
					}
					count++;
				}
			}
		}
	}
}
