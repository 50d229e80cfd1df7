/*
 * Maintains selection over a fixed array in which some entries act as "all" switches and the
 * others are ordinary items. Selection state lives in the items and is read and written only
 * through the isSelected and setSelected delegates. Select and Deselect apply the rules in static
 * helpers, store the resulting array and raise PropertyChanged.
 */
using System;
using System.Linq;
using System.ComponentModel;

namespace norlebex.Risiken.RisikoMatrix
{
    public class MultiSelectionViewModel<T> : INotifyPropertyChanged
    {
        private readonly Func<T, bool> _isAll;
        private readonly Func<T, bool> _isSelected;
        private readonly Action<T, bool> _setSelected;
        /// <summary>
        /// Null until the first Select or Deselect call.
        /// </summary>
        private T[] _selected;

        public MultiSelectionViewModel(T[] values, Func<T, bool> isAll, Func<T, bool> isSelected, Action<T, bool> setSelected)
        {
            _isAll = isAll;
            _isSelected = isSelected;
            _setSelected = setSelected;
            Values = values;
        }

        public T[] Values { get; }

        public T[] Selected
        {
            get => _selected;
            private set
            {
                _selected = value;
                OnPropertyChanged(nameof(Selected));
            }
        }

        public event PropertyChangedEventHandler PropertyChanged;

        public void Select(T selectedValue)
        {
            Selected = Select(Values, selectedValue, _isAll, _isSelected, _setSelected);
        }

        public void Deselect(T deselectedValue)
        {
            Selected = Deselect(Values, deselectedValue, _isAll, _isSelected, _setSelected);
        }

        internal static T[] Select(T[] allValues, T selectedValue, Func<T, bool> isAll, Func<T, bool> isSelected, Action<T, bool> setSelected)
        {
            // Picking an "all" entry selects every value. Otherwise, each "all" entry is set to
            // whether every ordinary item is now selected. Example: with [All, A, B] and B already
            // selected, selecting A sets All to true. If there are no ordinary items, All() over
            // an empty set is true.
            if (isAll(selectedValue))
                allValues.ForEach(x => setSelected(x, true));
            else
            {
                setSelected(selectedValue, true);
                allValues.Where(isAll)
                    .ForEach(x => setSelected(x, allValues.Where(i => !isAll(i)).All(isSelected)));
            }

            // The result is read after the updates, so it includes "all" entries that are set.
            var selected = allValues.Where(isSelected).ToArray();

            // Except uses default equality; every value outside the result is written false again.
            allValues.Except(selected).ForEach(x => setSelected(x, false));

            return selected;
        }

        internal static T[] Deselect(T[] allValues, T deselectedValue, Func<T, bool> isAll, Func<T, bool> isSelected, Action<T, bool> setSelected)
        {
            // Deselecting an "all" entry clears every value. Deselecting an item clears it, and
            // the "all" entries then turn false. Example: with [All, A, B] all selected,
            // deselecting A gives [B].
            if (isAll(deselectedValue))
                allValues.ForEach(x => setSelected(x, false));
            else
            {
                setSelected(deselectedValue, false);
                allValues.Where(isAll)
                    .ForEach(x => setSelected(x, allValues.Where(i => !isAll(i)).All(isSelected)));
            }

            var selected = allValues.Where(isSelected).ToArray();

            allValues.Except(selected).ForEach(x => setSelected(x, false));

            return selected;
        }

        private void OnPropertyChanged(string propertyName)
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
        }
    }
}
