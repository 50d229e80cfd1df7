/*
 * Shows and edits cost values for one scope's positions in a grid. SetData stores the structure,
 * the caller's cost list and the scope, then hooks the structure's position list so UpdateStruktur
 * reruns on each change. UpdateStruktur appends a zero-valued entry to the caller's list for each
 * in-scope position lacking one, then binds the matching entries in position order. CellFormatting
 * looks up each row's position by id to show its label and to lock the unit-cost columns for
 * yearly-before payments.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;

namespace norlebex.Wind
{
    public partial class KostenControl : UserControl
    {
        private FittingStructure<KostenDef> m_struktur;

        /// <summary>
        /// Rows bound to the grid; entry i is grid row i, which CellFormatting relies on to find
        /// the row's position.
        /// </summary>
        Kosten[] m_kosten;

        private Scope m_scope;
        private IList<Kosten> m_original;

        private Evdavik.Sim.Forms.PercentFormatter m_wktFormatter;
        private AscendingValidator<double> m_triFix;
        private AscendingValidator<double> m_triVar;
        private AscendingValidator<int> m_ascValid;

        public KostenControl()
        {
            InitializeComponent();
            m_wktFormatter = new Evdavik.Sim.Forms.PercentFormatter(this.dataGridView1, wkt);
            m_triFix = new AscendingValidator<double>(dataGridView1, fixmin, fix, fixmax);
            m_triVar = new AscendingValidator<double>(dataGridView1, varmin, variable, varmax);
            m_ascValid = new AscendingValidator<int>(dataGridView1, validfrom, validto);
            // Unsubscribing keeps a later change of the position list from calling UpdateStruktur
            // on a disposed control.
            this.Disposed += (s, e) =>
            {
                if (m_struktur != null)
                {
                    m_struktur.positionen.ListChanged -= positionen_ListChanged;
                }
            };
        }

        public void SetData(FittingStructure<KostenDef> struktur, IList<Kosten> kosten, Scope scope)
        {
            // Resubscribing only when the structure changes avoids a second handler, which would
            // rebuild the rows twice per change; struktur must not be null.
            if (m_struktur != struktur)
            {
                if (m_struktur != null)
                {
                    m_struktur.positionen.ListChanged -= positionen_ListChanged;
                }
                m_struktur = struktur;
                m_struktur.positionen.ListChanged += positionen_ListChanged;
            }
            m_scope = scope;
            m_original = kosten;
            this.UpdateStruktur();
        }

        void positionen_ListChanged(object sender, System.ComponentModel.ListChangedEventArgs e)
        {
            this.UpdateStruktur();
        }

        //Hat struktur zu tun
        protected void UpdateStruktur()
        {
            //Fehlende Positionen suchen und ergänzen
            var fehlt =
            from s in m_struktur.positionen.Where((s) => s.scope == m_scope)
            join k in m_original on s.id equals k.id into gj
            from c in gj.DefaultIfEmpty()
            where !gj.Any()
            select s;

            // fehlt yields each in-scope position without a matching id exactly once, since
            // DefaultIfEmpty gives one item for an empty group; new entries go into the caller's
            // own list.
            foreach (var neu in fehlt)
            {
                m_original.Add(new Kosten()
                {
                    id = neu.id,
                    fix = 0.0,
                    variable = 0.0,
                    validfrom = neu.DefaultValidFrom,
                    validto = neu.DefaultValidTo
                });
            }

            //In m_original sind nur die Inhalte, ohne labels, description usw.
            var q = from s in m_struktur.positionen.Where((s) => s.scope == m_scope)
                    join k in m_original on s.id equals k.id
                    select k;

            // Rows follow position order; an id present twice in m_original gives two rows.
            this.m_kosten = q.ToArray();
            kostenBindingSource.DataSource = this.m_kosten;
        }

        private void dataGridView1_CellFormatting(object sender, DataGridViewCellFormattingEventArgs e)
        {
            if (e.ColumnIndex == this.NameColumn.Index && e.RowIndex < m_kosten.Length)
            {
                e.Value =
                    (from s in m_struktur.positionen.Where((s) => s.id == m_kosten[e.RowIndex].id)
                     select s.label).FirstOrDefault();
            }

            if((e.ColumnIndex == this.varmin.Index || e.ColumnIndex == this.variable.Index || e.ColumnIndex == this.varmax.Index) && e.RowIndex < m_kosten.Length)
            {
                var po =
                    (from s in m_struktur.positionen.Where((s) => s.id == m_kosten[e.RowIndex].id)
                     select s.Payment).FirstOrDefault();
                // ReadOnly is set on every formatting pass, so it follows the position's current
                // payment method.
                bool ro = (po == PaymentMethod.yearlybefore);
                this.dataGridView1.Rows[e.RowIndex].Cells[e.ColumnIndex].ReadOnly = ro;
                e.CellStyle.BackColor = ro? System.Drawing.Color.LightGray: System.Drawing.Color.White;
            }
        }
    }
}
