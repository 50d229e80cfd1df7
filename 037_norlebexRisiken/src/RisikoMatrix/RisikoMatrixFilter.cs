/*
 * Builds and refreshes a row predicate for the risk matrix from the selections in a filter view
 * model. Wire subscribes to the view model and to its three multi-selection lists, and every
 * relevant change hands the caller a new predicate through updateFilter. That predicate runs
 * Filter, which admits a legend only if each of the five dimensions either has a selected "all"
 * entry or exactly one entry whose label equals the legend's value.
 */
using teldarel.data;
using Evdavik;
using Evdavik.Services;
using System;
using System.ComponentModel;
using System.Linq;

namespace norlebex.Risiken.RisikoMatrix
{
    internal static class RisikoMatrixFilter
    {
        public static void Wire(RisikoMatrixFilterViewModel viewModel, Action<Func<RisikoLegende, bool>> updateFilter)
        {
            viewModel
                .PropertyChanged += (sender, args) =>
                {
                    switch (args.PropertyName)
                    {
                        case nameof(RisikoMatrixFilterViewModel.SelectedKategorien):
                        case nameof(RisikoMatrixFilterViewModel.SelectedFelder):

                            // The lambda captures the view model, not its current selection, so
                            // each evaluation reads the selections as they are at that moment.
                            updateFilter(legende => Filter(legende, viewModel));
                            break;
                        default:
                            break;
                    }
                };

            // These three lists report changes through their own PropertyChanged, so they share
            // one handler that reacts only to "Selected".
            viewModel.Relevanzen.PropertyChanged += CreatePropetyChangedEventHandler<RisikoRelevanzViewModel>(viewModel, updateFilter);
            viewModel.Beauftragte.PropertyChanged += CreatePropetyChangedEventHandler<RisikoMitarbeiterViewModel>(viewModel, updateFilter);
            viewModel.Überwachung.PropertyChanged += CreatePropetyChangedEventHandler<RisikoMitarbeiterViewModel>(viewModel, updateFilter);
        }

        public static bool Filter(RisikoLegende legende, RisikoMatrixFilterViewModel viewModel)
        {
            // For example, a legend whose category is named "A" passes if an "all" entry is
            // selected or exactly one entry is labelled "A"; otherwise it is rejected here.
            if (viewModel.SelectedKategorien.AllOrSingleOrDefault(k => k.IsAll && k.IsSelected, k => k.Label == legende.kategorie.bezeichnung) == null)
            {
                return false;
            }

            // The catalog lookup runs per call, after the category check, so legends rejected by
            // category skip it.
            var rk = _CentralServices.Catalog(Central.Instance).RisikoKategorien();

            if (viewModel.SelectedFelder.AllOrSingleOrDefault(f => f.IsAll && f.IsSelected, f => f.Label == rk.Feld(legende.risk.feld)) == null)
            {
                return false;
            }

            // Relevanz is compared as text, so a relevance of 3 needs an entry labelled "3".
            if (viewModel.Relevanzen.AllOrSingleOrDefault(x => x.IsAll && x.IsSelected, x => x.Label == legende.risk.Relevanz.ToString()) == null)
            {
                return false;
            }

            if (viewModel.Beauftragte.AllOrSingleOrDefault(x => x.IsAll && x.IsSelected, x => x.Label == legende.risk.owner) == null)
            {
                return false;
            }

            if (viewModel.Überwachung.AllOrSingleOrDefault(x => x.IsAll && x.IsSelected, x => x.Label == legende.risk.bewertung) == null)
            {
                return false;
            }

            return true;
        }

        private static T AllOrSingleOrDefault<T>(this MultiSelectionViewModel<T> source, Func<T, bool> isAll, Func<T, bool> isSingle) where T : class
        {
            return AllOrSingleOrDefault<T>(source.Selected, isAll, isSingle);
        }

        private static T AllOrSingleOrDefault<T>(this T[] source, Func<T, bool> isAll, Func<T, bool> isSingle) where T : class
        {
            // The "all" test wins; SingleOrDefault returns null when nothing matches and throws
            // when more than one element matches.
            T kategorieViewModel = source.SingleOrDefault(isAll);
            if (kategorieViewModel == null)
            {
                kategorieViewModel = source.SingleOrDefault(isSingle);
            }

            return kategorieViewModel;
        }

        private static PropertyChangedEventHandler CreatePropetyChangedEventHandler<T>(RisikoMatrixFilterViewModel viewModel, Action<Func<RisikoLegende, bool>> updateFilter)
        {
            return (sender, args) =>
                    {
                        // Any other property name leaves the current filter unchanged.
                        if (args.PropertyName == "Selected")
                        {
                            updateFilter(legende => Filter(legende, viewModel));
                        }
                    };
        }

    }
}
