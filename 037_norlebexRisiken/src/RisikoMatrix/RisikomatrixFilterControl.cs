/*
 * Keeps five checked lists, each hosted in a tool strip drop-down, in step with a filter view
 * model in both directions. A user check calls Select or Deselect on the view model, then rebuilds
 * the list from the model's IsSelected values. View-model change events rebuild the lists the
 * other way. The shared _updating flag stops these paths from re-entering each other, since
 * rebuilding a list raises ItemCheck and changing the model raises PropertyChanged. SetData must
 * run before any list is checked, because the handlers dereference _viewModel.
 */
namespace norlebex.Risiken.RisikoMatrix
{
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Drawing;
    using System.Linq;
    using System.Windows.Forms;

    public partial class RisikomatrixFilterControl : UserControl
    {
        private readonly CheckedListBox _kategorieListbox;
        private readonly CheckedListBox _feldListbox;
        private readonly CheckedListBox _relevanzListbox;
        private readonly CheckedListBox _beauftragterListbox;
        private readonly CheckedListBox _überwachungListbox;
        private RisikoMatrixFilterViewModel _viewModel;
        /// <summary>
        /// True while the control is writing to the lists or the view model; every handler returns
        /// at once when it is set, so its own changes are not echoed back.
        /// </summary>
        private bool _updating;

        public RisikomatrixFilterControl()
        {
            this.InitializeComponent();
            _kategorieListbox = CreateCheckedListbox();
            _kategorieListbox.ItemCheck += this.KategorieListboxOnItemCheck;

            _feldListbox = CreateCheckedListbox();
            _feldListbox.ItemCheck += this.FeldListboxOnItemCheck;

            _relevanzListbox = CreateCheckedListbox();
            // The provider lambda reads _viewModel at each check, so a handler built here, before
            // SetData assigns a model, uses whichever model is current when the user clicks.
            _relevanzListbox.ItemCheck += CreateItemCheckEventHandler<RisikoRelevanzViewModel>(_relevanzListbox, () => _viewModel.Relevanzen, x => x.IsSelected);

            _beauftragterListbox = CreateCheckedListbox();
            _beauftragterListbox.ItemCheck += CreateItemCheckEventHandler<RisikoMitarbeiterViewModel>(_beauftragterListbox, () => _viewModel.Beauftragte, x => x.IsSelected);

            _überwachungListbox = CreateCheckedListbox();
            _überwachungListbox.ItemCheck += CreateItemCheckEventHandler<RisikoMitarbeiterViewModel>(_überwachungListbox, () => _viewModel.Überwachung, x => x.IsSelected);

            kategorieDropDown.DropDownItems.Add(new ToolStripControlHost(_kategorieListbox));
            feldDropDown.DropDownItems.Add(new ToolStripControlHost(_feldListbox));
            relevanzDropDown.DropDownItems.Add(new ToolStripControlHost(_relevanzListbox));
            beauftragterDropDown.DropDownItems.Add(new ToolStripControlHost(_beauftragterListbox));
            ueberwachungDropDown.DropDownItems.Add(new ToolStripControlHost(_überwachungListbox));
        }

        /// <summary>
        /// Attaches the change handlers and fills all five lists from the model. Only changes to
        /// Kategorien or Felder on the main model rebuild the first two lists; the other three
        /// lists follow the Selected property of their own selection models.
        /// </summary>
        public void SetData(RisikoMatrixFilterViewModel viewModel)
        {
            _viewModel = viewModel;
            _viewModel.PropertyChanged += (sender, args) =>
            {
                if (_updating)
                {
                    return;
                }
                _updating = true;
                switch (args.PropertyName)
                {
                    case nameof(viewModel.Kategorien):
                    case nameof(viewModel.Felder):
                        UpdateDatasources();
                        break;
                }
                _updating = false;
            };

            _viewModel.Relevanzen.PropertyChanged += CreatePropetyChangedEventHandler(_relevanzListbox, _viewModel.Relevanzen, x => x.IsSelected);
            _viewModel.Beauftragte.PropertyChanged += CreatePropetyChangedEventHandler(_beauftragterListbox, _viewModel.Beauftragte, x => x.IsSelected);
            _viewModel.Überwachung.PropertyChanged += CreatePropetyChangedEventHandler(_überwachungListbox, _viewModel.Überwachung, x => x.IsSelected);

            // The first fill runs under _updating so that the ItemCheck events raised by
            // SetItemCheckState do not call Select or Deselect on the model.
            _updating = true;
            UpdateDatasources();
            UpdateListBox(_relevanzListbox, _viewModel.Relevanzen.Values, vm => vm.IsSelected);
            UpdateListBox(_beauftragterListbox, _viewModel.Beauftragte.Values, vm => vm.IsSelected);
            UpdateListBox(_überwachungListbox, _viewModel.Überwachung.Values, vm => vm.IsSelected);
            _updating = false;
        }

        protected override void OnLoad(EventArgs e)
        {
            base.OnLoad(e);
            this.DoubleBuffered = true;
        }

        /// <summary>
        /// Items are shown by their Label property, and one click toggles a check. A maximum width
        /// of 0 leaves the width unlimited, while the height stays between 200 and 500 pixels.
        /// </summary>
        private static CheckedListBox CreateCheckedListbox()
        {
            return new CheckedListBox
            {
                Dock = DockStyle.Fill,
                DisplayMember = "Label",
                ValueMember = "IsSelected",
                CheckOnClick = true,
                MinimumSize = new Size(100, 200),
                MaximumSize = new Size(0, 500)
            };
        }

        private void KategorieListboxOnItemCheck(object sender, ItemCheckEventArgs args)
        {
            if (_updating)
            {
                return;
            }
            _updating = true;
            // ItemCheck fires before the box changes state, so the new state is read from
            // args.NewValue. Indeterminate matches neither case and changes nothing in the model.
            var item = (RisikoKategorieViewModel)_kategorieListbox.Items[args.Index];
            switch (args.NewValue)
            {
                case CheckState.Unchecked:
                    _viewModel.Deselect(item);
                    break;
                case CheckState.Checked:
                    _viewModel.Select(item);
                    break;
            }
            // Both the category list and the field list are rebuilt after a change to either one,
            // so each shows the model's current arrays and selection flags.
            UpdateDatasources();
            _updating = false;
        }

        private void FeldListboxOnItemCheck(object sender, ItemCheckEventArgs args)
        {
            if (_updating)
            {
                return;
            }
            _updating = true;
            var item = (RisikoFeldViewModel)_feldListbox.Items[args.Index];
            switch (args.NewValue)
            {
                case CheckState.Unchecked:
                    _viewModel.Deselect(item);
                    break;
                case CheckState.Checked:
                    _viewModel.Select(item);
                    break;
            }
            UpdateDatasources();
            _updating = false;
        }

        /// <summary>
        /// Builds the shared check handler for the three lists backed by a MultiSelectionViewModel.
        /// After Select or Deselect, the list is rebuilt from the model, so the checks shown come
        /// from isSelected rather than from the click.
        /// </summary>
        private ItemCheckEventHandler CreateItemCheckEventHandler<T>(CheckedListBox listbox, Func<MultiSelectionViewModel<T>> viewModelProvider, Func<T, bool> isSelected)
        {
            return (sender, args) =>
            {
                if (_updating)
                {
                    return;
                }
                _updating = true;
                var item = (T)listbox.Items[args.Index];
                var viewModel = viewModelProvider();
                switch (args.NewValue)
                {
                    case CheckState.Unchecked:
                        viewModel.Deselect(item);
                        break;
                    case CheckState.Checked:
                        viewModel.Select(item);
                        break;
                }
                UpdateListBox(listbox, viewModel.Values, isSelected);
                _updating = false;
            };
        }

        /// <summary>
        /// Only a change to Selected triggers a rebuild; other property names pass through with
        /// _updating briefly set.
        /// </summary>
        private PropertyChangedEventHandler CreatePropetyChangedEventHandler<T>(CheckedListBox listbox, MultiSelectionViewModel<T> viewModel, Func<T, bool> isSelected)
        {
            return (sender, args) =>
            {
                if (_updating)
                {
                    return;
                }
                _updating = true;
                if (args.PropertyName == nameof(viewModel.Selected))
                {
                    UpdateListBox(listbox, viewModel.Values, isSelected);
                }
                _updating = false;
            };
        }

        private void UpdateDatasources()
        {
            UpdateListBox(_kategorieListbox, _viewModel.Kategorien, vm => vm.IsSelected);
            UpdateListBox(_feldListbox, _viewModel.Felder, vm => vm.IsSelected);
        }

        /// <summary>
        /// Replaces all items with data, sets each check from isSelected, and then tries to keep
        /// the scroll position and the selection.
        /// </summary>
        private static void UpdateListBox<T>(CheckedListBox listBox, T[] data, Func<T, bool> isSelected)
        {
            var numberOfExistingItems = listBox.Items.Count;
            var maxItemCount = listBox.Height / listBox.ItemHeight;
            // Example: Height 200 and ItemHeight 15 give maxItemCount 13. With 20 existing items
            // and TopIndex 4, topIndex is 4 + 13 − 1 = 16, the last visible row, so selecting it
            // keeps that part of the list in view. With fewer than 13 items, topIndex is 0.
            var topIndex = numberOfExistingItems < maxItemCount ? 0 : listBox.TopIndex + maxItemCount - 1;
            var selectedItem = listBox.SelectedItem;

            listBox.BeginUpdate();

            listBox.Items.Clear();
            listBox.Items.AddRange(data.Cast<object>().ToArray());

            for (var i = 0; i < listBox.Items.Count; i++)
            {
                var item = (T)listBox.Items[i];
                listBox.SetItemCheckState(i, isSelected(item) ? CheckState.Checked : CheckState.Unchecked);
            }

            // The scroll position is restored only when the item count is unchanged and the index
            // is still in range.
            if (numberOfExistingItems == listBox.Items.Count && topIndex < listBox.Items.Count)
            {
                listBox.SelectedIndex = topIndex;
            }
            // A previously selected item that is still present replaces the topIndex selection;
            // Contains finds it by equality.
            if (selectedItem != null && listBox.Items.Contains(selectedItem))
            {
                listBox.SelectedItem = selectedItem;
            }

            listBox.EndUpdate();
        }
    }
}
