/*
 * Asset position that holds purchases, per-period parameters and a depreciation rate, and builds
 * its yearly event sequence for a simulation trajectory. Changes to either binding list are
 * forwarded as property change notifications named after the list. RebuildEvents replaces a
 * trajectory's events with the sequence from BuildEvents and reports errors instead of throwing.
 * The parameter set is also exposed as the object's style.
 */
using Evdavik;
using Evdavik.Framework;
using Evdavik.Styles;
using Evdavik.Inventory;
using Evdavik.Properties;
using Evdavik.Sim;
//using Evdavik.SimBody;
using System;
using System.CodeDom.Compiler;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using norlebex.Risikofaktor;
using teldarel.data;

namespace norlebex.Assets
{
    public class VermoegensPosition : GroupedArticle, IStyledObject
    {
        public double Afa { get; set; }
        public bool Wertaufholung { get; set; }
        public BindingList<Kauf> kaeufe;
        public BindingList<PerYearData> PerPeriod;

        public VermoegensPosition()
        {
            // The default depreciation rate of 0.01 is passed as the percent of each yearly
            // AbschreibungEvent.
            Afa = 0.01;
            kaeufe = new BindingList<Kauf>();
            PerPeriod = new BindingList<PerYearData>();
            // Handlers are attached before the first Add, so the initial PerYearData entry already
            // raises a PerPeriod change notification.
            kaeufe.ListChanged += kaeufe_ListChanged;
            PerPeriod.ListChanged += PerYear_ListChanged;
            Preview.Spots = CreateSpots(InventoryTemplate.Template, null);
            // The list starts with one entry, so PerYearDefault normally has a last value to
            // extend from.
            PerPeriod.Add(new PerYearData());
        }

        private void PerYear_ListChanged(object sender, ListChangedEventArgs e)
        {
            OnPropertyChanged("PerPeriod");
        }

        private void kaeufe_ListChanged(object sender, ListChangedEventArgs e)
        {
            OnPropertyChanged("kaeufe");
        }

        /// <summary>
        /// Periods past the end of the list reuse the last entry's values in a new object. For
        /// example, with 3 entries, t = 5 gives a copy of entry 2. An empty list yields the
        /// defaults, with Beta = 1.
        /// </summary>
        public PerYearData PerYearDefault(int t)
        {
            if (t < PerPeriod.Count)
            {
                return PerPeriod[t]; // Kopie aufwendig..
            }
            if (PerPeriod.Count == 0)
                return new PerYearData();
            return new PerYearData{ 
                Beta = PerPeriod.Last().Beta,
                NRGAnteilCUR = PerPeriod.Last().NRGAnteilCUR, 
                NRGAnteilPreis = PerPeriod.Last().NRGAnteilPreis};
        }


        public override void RebuildEvents(Trajectory p, EventContext ec)
        {
            try
            {
                // The old events are cleared first, so the trajectory holds only the freshly built
                // sequence.
                p.Events.Clear();
                BuildEvents(p, ec);
            }
            catch (Exception err)
            {
                // The error goes to the central error handler and is not rethrown. Events added
                // before the failure stay in the trajectory.
                Central.Instance.Get<IErrorHandler>(Sole.ErrorHandler).ReportError(err);
            }
        }

        protected virtual void BuildEvents(Trajectory p, EventContext ec)
        {
            // Each plan period adds five events: a sum reset at its start date, then depreciation,
            // one value-adjustment and book-value pair, and the NRG event at its end date. Three
            // plan periods therefore give 15 events.
            for (int t = 0; t < ec.plan.Length; t++)
            {
                p.Events.Add(new SummenReset() { Time = ec.plan[t].startdate });
                p.Events.Add(new AbschreibungEvent() { Time = ec.plan[t].enddate, percent = Afa });
                // The Wertaufholung flag decides which value-adjustment and book-value event pair
                // is used.
                if (Wertaufholung)
                {
                    p.Events.Add(new Irgendwas2Event() { Time = ec.plan[t].enddate });
                    p.Events.Add(new Buchwert2Event() { Time = ec.plan[t].enddate });
                }
                else
                {
                    p.Events.Add(new Wertberichtigung1Event() { Time = ec.plan[t].enddate });
                    p.Events.Add(new Buchwert1Event() { Time = ec.plan[t].enddate });
                }
                p.Events.Add(new NRG1Event() { Time = ec.plan[t].enddate });
            }
        }

        private VermoegensParam m_param;
        
        public VermoegensParam Param
        {
            // Lazily creates the parameter set, as in VermoegensGruppe.
            get { return m_param == null ? m_param = new VermoegensParam() : m_param; }
            set { m_param = value; }
        }

        IStyledObject IStyledObject.GetParent()
        {
            throw new NotImplementedException();
        }

        IStyleClass IStyledObject.GetStyle()
        {
            return m_param;
        }

        IEnumerable<IStyledObject> IStyledObject.GetChilds()
        {
            return null;
        }

        IStyleSheet IStyledObject.GetSheet()
        {
            return null;
        }

        event ObjectChangedHandler IStyledObject.ParentChanged
        {
            add { throw new NotImplementedException(); }
            remove { throw new NotImplementedException(); }
        }

        event ObjectChangedHandler IStyledObject.SheetChanged
        {
            add { throw new NotImplementedException(); }
            remove { throw new NotImplementedException(); }
        }
    }
}
