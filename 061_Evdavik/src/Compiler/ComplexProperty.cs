/*
 * Adds lazy caching to a complex property source when its creator is independent: the first
 * GetValue call reads the wrapped source, and later calls return that stored result. A
 * source-change handler puts the wrapper back in the locked state so the next read fetches again.
 */
using System;
using Evdavik;
using Evdavik.Properties;

namespace Evdavik.Compiler
{
	public class ComplexProperty : IComplexPropertySource
	{
		public enum state {none, locked, cached};
		private state	m_state;
		private double	m_cachedvalue;
		
		private readonly IComplexPropertySource	m_source;

		public static IComplexPropertySource	Create(IComplexPropertyCreator creator, IComplexPropertySource source)
		{
			// Sources from creators that are not independent are returned unwrapped, so every read
			// goes straight to the source.
			if (creator.IsIndependent)
			{
				return new ComplexProperty(source); // wrap with lazy behaviour
			}
			else
			{
				return source; // return source
			}
		}

		private ComplexProperty(IComplexPropertySource source)
		{
			if (source == null)
				throw new ArgumentNullException("ComplexProperty.Source");
			
			m_source = source;
			// Starting locked makes the first GetValue fetch from the source instead of returning
			// the default zero in m_cachedvalue.
			m_state = state.locked;
		}

		private void	OnSourceChanged(object sender, System.ComponentModel.PropertyChangedEventArgs e)
		{
			// Only marks the cache stale; the source is read again on the next GetValue.
			m_state = state.locked;
		}
	
		public double GetValue(PropertyProvider p)
		{
			if (m_state == state.none)
			{
				return m_source.GetValue(p); // no op
			}
			// Once cached, the stored value is returned whatever provider p is passed, so a later
			// call with another provider still gets the first provider's result.
			if (m_state == state.locked)
			{
				m_cachedvalue = m_source.GetValue(p);
				m_state = state.cached;
			}
			return m_cachedvalue;
		}

		#region INotifyPropertyChanged Members

		public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;

		[Algebra.Annotations.NotifyPropertyChangedInvocator]
		protected virtual void OnPropertyChanged(string propertyName)
		{
			PropertyChanged?.Invoke(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
		}

		public void Initialize(ProviderTemplate template) { }
		#endregion
	}
}
