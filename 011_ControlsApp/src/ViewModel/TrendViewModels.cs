using System;
using System.Windows.Input;
using SimBuisnessLayer;

namespace ControlsApp.ViewModel
{
    /// <summary>View model of the trend charts page (one TrendSingleViewModel per chart).</summary>
    public class TrendChartsViewModel : BaseViewModel
    {
        public TrendChartsViewModel(DocEnvironment doc) : base(doc) { }
    }

    /// <summary>One trend chart; remembers the first date the horizontal axis shows.</summary>
    public class TrendSingleViewModel : BaseViewModel
    {
        public DateTime FirstHorizontalTick { get; private set; }
        public void setFirstHorizontalTick(DateTime first)
        {
            FirstHorizontalTick = first;
            OnPropertyChanged("FirstHorizontalTick");
        }
    }

    /// <summary>View model of the range compare page.</summary>
    public class RangeCompareViewModel : BaseViewModel
    {
        public RangeCompareViewModel(DocEnvironment doc) : base(doc) { }
    }
}

namespace ControlsApp.Commands
{
    /// <summary>ICommand that runs an action with the command parameter.</summary>
    public class RelayCommand : ICommand
    {
        readonly Action<object> m_execute;
        public RelayCommand(Action<object> execute) { m_execute = execute; }
        public event EventHandler CanExecuteChanged { add { CommandManager.RequerySuggested += value; } remove { CommandManager.RequerySuggested -= value; } }
        public bool CanExecute(object parameter) => true;
        public void Execute(object parameter) => m_execute(parameter);
    }
}
