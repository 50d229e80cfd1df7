/*
 * Loads the navigator list once at construction and exposes a bound command that receives the
 * clicked navigator item. When the item's text matches a known entry, a new view model is assigned
 * to SelectedViewModel, whose setter raises change notification so the view can swap content.
 */
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Runtime.CompilerServices;
using SimBuisnessLayer;
using System;
using System.Windows.Input;
using ControlsApp.Commands;

namespace ControlsApp.ViewModel
{
    public class MainViewModel:BaseViewModel, INotifyPropertyChanged
    {

        private ICommand _goToTabCommand;
        private BaseViewModel _selectedViewModel;

        private DocEnvironment m_document;

        public MainViewModel()
        {
            NavigatorItems = Helper.GetNavigatorData();
        }

        public BaseViewModel SelectedViewModel
        {
            get
            {
                return _selectedViewModel;
            }
            set
            {
                _selectedViewModel = value;
                OnPropertyChanged("SelectedViewModel");
            }
        }
        public ICommand GoToTabCommand
        {
            get
            {
                // The command is created on first read and then cached, so every binding gets the
                // same instance.
                return _goToTabCommand ?? (_goToTabCommand = new RelayCommand(TabClicked));

            }
        }
        public ObservableCollection<NavigatorItem> NavigatorItems
        {
            get; private set;
        }


        public event PropertyChangedEventHandler PropertyChanged;
        protected virtual void OnPropertyChanged(string propertyName)
        {
            if (PropertyChanged != null)
            {
                PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
            }
        }

        private void TabClicked(object args)
        {
            // The command parameter must be a NavigatorItem; any other value makes the cast yield
            // null and the Item access throw.
            var item = (args as NavigatorItem).Item;


            // Only this exact, case-sensitive text opens a view; other items leave the current
            // selection unchanged.
            if (item == "Range Compare")
            {
                SelectedViewModel = new RangeCompareViewModel(m_document);
            }
        }

    }
}
