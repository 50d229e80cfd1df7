/*
 * Base for report nodes that show the risk table: it keeps per-report column settings, a tab strip
 * and a filter overlay, and a row filter. OnSetDocument loads the settings stored under
 * SettingsName, or creates them, then builds the overlays, calls the base and wraps the document
 * in data. Activate hooks an options refresh and a filter view model. SetData passes data,
 * settings and filter to the RenderRisikoBericht held in the paragraph. A change to the checked
 * columns, the filter or export options re-renders the form. The two concrete nodes differ only in
 * their settings key.
 */
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;

using Evdavik.Aggr;
using Evdavik.BasicApp;
using Evdavik.Commands;
using UserSettings = Evdavik.Commands.UserSettings;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Render;

using NavBase;

using norlebex.Risiken.Options;

namespace norlebex.Risiken
{
	public abstract class ReportRisikoInventarBase : Evdavik.Nodes.PrintableRenderedNode
	{
        protected RDoc data;
		protected UserSettings m_user;
        /// <summary>
        /// Kept so Deactivate can remove the same delegate that Activate added to OptionsOK.
        /// </summary>
        private System.Action _refreshHandler;

		#region ABSTRACT
		protected abstract string SettingsName { get; }
		#endregion
		
		#region GUI Overlays
		protected LocalTabStrip m_Tab;
		protected RisikoMatrix.RisikomatrixFilterControl m_Filter;
		#endregion
		/// <summary>The user's filter (category, field, relevance, owner); all rows when null.</summary>
		protected System.Func<teldarel.data.RisikoLegende, bool> m_filter;

		/// <summary>
		/// Gives every defined column when AllowedColumns is null, else only the columns named in
		/// AllowedColumns.
		/// </summary>
		protected ColumnDefinition[] AvailableColumns
		{
			get
			{				
				if (AllowedColumns == null)
					return RenderRisikoBericht.ColumnDefinitions.ToArray();
				else
					return RenderRisikoBericht.ColumnDefinitions.ColumnsByName(AllowedColumns).ToArray();
			}
		}

		private string[] allowedColumns;

		[NodeSwitch("Zulässige Spalten (komma getrennt) TESTING")]
		[EnumColumn("Predefined Columns", "VordefinierteSpalten")]
		public string[] AllowedColumns
		{
			get { return allowedColumns; }
			// The value is stored in the order of the program's column definitions, not in the
			// order it was given.
			set { allowedColumns = OrderByProgramDefinedOrder(value); }
		}

		private string[] predefinedColumns;

		[NodeSwitch("Vordefinierte Spalten (komma getrennt) TESTING")]
		[EnumColumn("Predefined Columns", "VordefinierteSpalten")]
		public string[] PredefinedColumns
		{
			get { return predefinedColumns; }
			set { predefinedColumns = OrderByProgramDefinedOrder(value); }
		}

		/// <summary>
		/// Returns the columns from the program-defined column definition order
		/// that is present in the specified array of columns to be presented
		/// </summary>
		private static string[] OrderByProgramDefinedOrder(string[] columns)
		{
			var columndefs = RenderRisikoBericht.ColumnDefinitions.ColumnsByName(columns);
			return columndefs.Select(x => x.name).ToArray();
		}

		public override void Activate()
		{
			base.Activate();
            WireReportSettingsUpdates();
            // The filter offers the risks as they are now and starts with all of them.
            var vm = new RisikoMatrix.RisikoMatrixFilterViewModel(new Legende(data).legende, Evdavik.Services._RIServicesExtension.RisikoKategorien(Evdavik.Services._CentralServices.Catalog(Evdavik.Central.Instance)));
            m_Filter.SetData(vm);
            // The filter starts as null, so all rows show. The callback stores each new predicate
            // and re-renders.
            m_filter = null;
            RisikoMatrix.RisikoMatrixFilter.Wire(vm, f => { m_filter = f; Form.render(); });
        }

		public override void Deactivate()
		{
            UnwireReportSettingsUpdates();
            base.Deactivate();
		}

		/// <summary>
		/// Checked columns come from PredefinedColumns first, then AllowedColumns, then every
		/// defined column name. Assigning through User also hooks change notifications.
		/// </summary>
		protected virtual void CreateSettings()
		{			
			UserSettings s = new UserSettings();
			if (PredefinedColumns == null)
			{
				if (AllowedColumns == null)
				{
					s.checkedcolumns = new List<string>(RenderRisikoBericht.ColumnDefinitions.GetNames()).ToArray();
				}
				else
				{
					s.checkedcolumns = AllowedColumns;
				}
			}
			else
			{
				s.checkedcolumns = PredefinedColumns;
			}
			User = s;
		}

		/// <summary>
		/// The setter moves the PropertyChanged handler from the old settings object to the new
		/// one, so only the current one triggers renders. It also passes the new settings to the
		/// tab strip once that strip exists.
		/// </summary>
		protected UserSettings User
		{
			get { return m_user; }
			set
			{
				if (m_user != null)
					m_user.PropertyChanged -= OnUserPropertyChanged;
				
				m_user = value;

				if (m_user != null)
					m_user.PropertyChanged += OnUserPropertyChanged;

				if (m_Tab != null)
					m_Tab.Settings = value;

			}
		}

		/// <summary>
		/// When the tree view is gone, the handler removes itself and does not render.
		/// </summary>
		private void OnUserPropertyChanged(object sender, PropertyChangedEventArgs e)
		{
			//We must check if we are trying to update the settings for a disposed Form (PTU-7734).
			if (this.TreeView == null || this.TreeView.IsDisposed)
			{
				if (m_user != null)
				m_user.PropertyChanged -= OnUserPropertyChanged;
				return;
			}
			
			//Re-render Form when selection of checked columns changes
			if (e.PropertyName == "checkedcolumns" || e.PropertyName == "Filter")
				this.Form.render();
		}

		protected virtual void CreateOverlays()
		{
			LocalTabStrip Tab = new LocalTabStrip();
			m_Tab = Tab;
			Tab.Dock = System.Windows.Forms.DockStyle.None;
			Tab.Location = new Point(5, 5);
			Tab.BackColor = System.Drawing.Color.White;
			Tab.AutoSize = true;

			Tab.OptionsVisible = false;
			Tab.AddColumns(AvailableColumns);
			Tab.Settings = this.m_user;
			Tab.FilterVisible = true;
			// Only these column names get a filter entry in the tab strip. The match ignores case
			// because of ToLower.
			foreach (ColumnDefinition cd in AvailableColumns)
			{
				switch (cd.name.ToLower())
				{

					case "kategorie":
					case "ueb.durch":
					case "massn.art":
					case "feld":
					case "bezeichnung":
					case "pruef.durch":
					case "owner":
					case "relevanz":
					case "massn.bezeichnung":
					case "massn.status":
						Tab.AddFilterColumn(cd);
						break;
				}
			}

			this.Form.AddOverlay(Tab, 0);
			// The filter control sits 5 px to the right of the tab strip's preferred width.
			m_Filter = new RisikoMatrix.RisikomatrixFilterControl { Location = new Point(Tab.Left + Tab.PreferredSize.Width + 5, 5), BackColor = Tab.BackColor };
			this.Form.AddOverlay(m_Filter, 0);
		}

		protected override void OnSetDocument()
		{
			// Settings are shared through TableSettings under SettingsName. New settings are
			// stored there so later loads reuse them.
			User = Evdavik.TableSettings.Get_Item(SettingsName);
			if (User == null)
			{
				CreateSettings();
				Evdavik.TableSettings.Set_Item(SettingsName, User);
			}
			CreateOverlays();
			
            // This must come after settings since 
			//  Render can occur when setting document and should be current with filter
			//  that references RenderRisikoBericht.ColumnDefinitions.Count
			base.OnSetDocument();
			// data is built only after the base call, from m_document.
			data = new RDoc(this.m_document);
		}

		public override void SetData(Paragraph ri)
		{
			((RenderRisikoBericht)ri[0]).SetData(data, this.m_user);
			SetFilter((RenderRisikoBericht)ri[0]);
		}

		/// <summary>Gives the report the user's filter unless the report fixes its own.</summary>
		protected void SetFilter(RenderRisikoBericht rb)
		{
			if (!rb.LockFilter) rb.Filter = m_filter;
		}

		public override Paragraph CreateRenderInfo(bool printing)
		{
			var rrb = CreateRI();
			// Every report this creates is subscribed here, so a sort change rebuilds its table.
			rrb.SortChanged += OnSortChanged;

			return new Paragraph(rrb, this);	
		}

		public void OnSortChanged(TableRenderInfo t)
		{
			if (Form != null)
			{
				// Does nothing when there is no form. The graphics object is used to rebuild and
				// is disposed after the refresh.
				var graphics = Form.CreateGraphics();
				t.Rebuild(graphics);
				Form.Refresh();
				graphics.Dispose();
			}
		}

		protected virtual RenderRisikoBericht CreateRI()
		{
			return new RenderRisikoBericht { Titel = Text };
		}

        private void WireReportSettingsUpdates()
        {
            // The options hook is added only when the available columns include the insurance
            // comparison column.
            if (AvailableColumns.Any(cd => cd.name == "Versicherung.SollIstVergleich"))
            {
                _refreshHandler = RiskExportSettings.InstanceOrDefault().AreExcludedComparisonsChanged(() =>
                {
                    Form.Invalidate();
                    Form.render();
                });
                // OptionsOK invokes the stored handler, which invalidates and re-renders the form.
                Evdavik.Central.Instance.Get<OptionsPageManager>(NavBase.Program.OptionsPageManagerKey).OptionsOK += _refreshHandler.Invoke;
            }
        }

        private void UnwireReportSettingsUpdates()
        {
            if (_refreshHandler != null)
            {
                Evdavik.Central.Instance.Get<OptionsPageManager>(NavBase.Program.OptionsPageManagerKey).OptionsOK -= _refreshHandler.Invoke;
                _refreshHandler = null;
            }
        }
    }

    [NodeAttribute("ReportRisikoinventar", "Report Risikoinventar")]
	public class ReportRisikoInventarNode : ReportRisikoInventarBase
	{
		/// <summary>
		/// Key under which this report's column settings are stored in TableSettings.
		/// </summary>
		protected override string SettingsName => "RisikoInventar";
	}

	[NodeAttribute("RUebersicher", "Risikoübersicht")]
	public class ReportRisikoUebersichtNode : ReportRisikoInventarBase
	{
		protected override string SettingsName => "RisikoUebersicht";
	}
}
