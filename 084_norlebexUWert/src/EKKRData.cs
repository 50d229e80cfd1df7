/*
 * Holds four editable parameters, two reference values, a ratio and an adjust flag, and raises
 * PropertyChanged through OnPropertyChanged whenever a setter stores a value that differs from the
 * current one, so bound views refresh.
 */
using System.ComponentModel;
namespace norlebex.UWert
{
	/// <summary>
	/// Parameter
	/// können geändert werden
	/// </summary>

	public class EKKRData : INotifyPropertyChanged
	{
		/// <summary>
		/// Binding Baum: Referenzliniensteigung EKK
		/// </summary>

		private double m_EKKReference;
		/// <summary>
		/// Binding Baum: Referenzliniensteigung EKQ
		/// </summary>

		private double m_EKQReference;
		/// <summary>
		/// Binding Baum: Äquivalenzquoten
		/// </summary>

		#region Binding Baum
		private double m_ZEQ;
		/// <summary>
		/// Starts false and the three doubles start at 0, as no constructor sets them.
		/// </summary>
		private bool m_ZEQAnpassen;

		public event PropertyChangedEventHandler PropertyChanged;

		protected void OnPropertyChanged(string key)
		{
			if (PropertyChanged != null)
				PropertyChanged(this, new PropertyChangedEventArgs(key));

		}
		#endregion Binding Baum

		public double EKKReference
		{
			get => m_EKKReference;
			set
			{
				// Exact comparison: assigning the same number raises nothing, while NaN never
				// equals itself, so assigning NaN raises the event each time.
				if (value != m_EKKReference)
				{
                    m_EKKReference = value;
					OnPropertyChanged(nameof(EKKReference));
				}
			}
		}
		public double EKQReference
		{
			get => m_EKQReference;
			set
			{
				if (value != m_EKQReference)
				{
                    m_EKQReference = value;
					OnPropertyChanged(nameof(EKQReference));
				}
			}
		}

		public double ZEQ
		{
			get => m_ZEQ;
			set
			{
				if (value != m_ZEQ)
				{
					m_ZEQ = value;
					OnPropertyChanged(nameof(ZEQ));
				}
			}
		}
        public bool ZEQAnpassen
		{
			get => m_ZEQAnpassen;
			set
			{
				if (value != m_ZEQAnpassen)
				{
					m_ZEQAnpassen = value;
					OnPropertyChanged(nameof(ZEQAnpassen));
				}
			}
		}
	}
}
