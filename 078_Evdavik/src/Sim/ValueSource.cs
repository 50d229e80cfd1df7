/*
 * Declares value sources that yield a value for an action parameter, and a double source backed by
 * a named simulation property. Initialize resolves the property accessor from the simulation
 * template and GetValue reads it for the current period. Claim registers the property as read.
 * Clone gives a fresh, uninitialized copy, so every clone must be initialized before use.
 */
using Evdavik.Properties;
using System;
using System.Diagnostics;

namespace Evdavik.Sim
{
	public interface IValueSource
	{
		string Name { get; }
		double GetValue(ActionParameter param);
		void Initialize(ActionParameter param);
	}

	public interface IValueSource<T>
	{
		string Name { get; }
		T GetValue(ActionParameter param);
		void Initialize(ActionParameter param);
		void Claim(EffectedPositions ep);
		IValueSource<T> Clone();
	}

	[DebuggerDisplay("ValueSource {Name}")]
	public class PropertyValueSource : IValueSource<double>
	{
		protected readonly string m_fieldname;
		protected IPropertyAccessor<double> m_templateindex;
		public PropertyValueSource(string fieldname)
		{
			m_fieldname = fieldname;
		}

		public double GetValue(ActionParameter param)
		{
			// m_templateindex is null until Initialize has run, so Initialize must come first.
			return m_templateindex[param.simperiod];
		}

		public void Initialize(ActionParameter param)
		{
			m_templateindex = param.SimTemplate.SafeAccessorOf<double>(m_fieldname);
		}

		public string Name => m_fieldname;

		public void Claim(EffectedPositions ep)
		{
			// Registers a read of this property with the effected positions.
			ep.Add(m_fieldname, Properties.op.read, ushort.MaxValue);
		}

		public virtual IValueSource<double> Clone()
		{
			// Only the name is copied, so the clone needs its own Initialize.
			return new PropertyValueSource(m_fieldname);
		}
	}

	public class PropertyMemberSource : PropertyValueSource
	{
		PropertyMemberTemplate m_pvt;
		public PropertyMemberSource(PropertyMemberTemplate pvt) : base(pvt.Name)
		{
			m_pvt = pvt;
		}

		/// <summary>
		/// Keeps the member template, so a clone is still a member source.
		/// </summary>
		public override IValueSource<double> Clone()
		{
			return new PropertyMemberSource(m_pvt);
		}

		public Type ReflectedObject => m_pvt.MemberInfo.ReflectedType;
	}
}
