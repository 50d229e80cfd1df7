/*
 * Holds a single editable parameter that starts at 1.0 and notifies bound listeners through
 * PropertyChanged only when a different value is assigned.
 */
using System.ComponentModel;
namespace norlebex.UWert
{
	/// <summary>
	/// Parameter
	/// können geändert werden
	/// </summary>

	public class EKMRData : INotifyPropertyChanged
	{
		/// <summary>
		/// Binding Baum: Equity Beta
		/// </summary>

		#region Binding Baum
		private double m_EquityBeta;

		public event PropertyChangedEventHandler PropertyChanged;

		public EKMRData()
		{
			// Goes through the setter, but no handler can be attached during construction, so no
			// event is raised here.
			EquityBeta = 1.0;
		}

		protected void OnPropertyChanged(string key)
		{
			if (PropertyChanged != null)
				PropertyChanged(this, new PropertyChangedEventArgs(key));

		}
		#endregion Binding Baum

		public double EquityBeta
		{
			get => m_EquityBeta;
			set
			{
				if (value != m_EquityBeta)
				{
					m_EquityBeta = value;
					OnPropertyChanged(nameof(EquityBeta));
				}
			}
		}
	}
}
