using System;
using Evdavik.DropZone.Shared;

namespace Evdavik.DropZone.TargetItems
{
	/// <summary>
	/// Das Item wird als doppeltes Target eingebunden; an der Stelle des einen Targets werden die x-Werte abgelegt, an der
	/// Stelle des anderen die y-Werte.
	/// Diese Umgehung ist notwendig, um nichts am vorhandenen Modell ändern zu müssen.
	/// </summary>
	public class CovarianceItem : IValueTarget<double>
	{
		private readonly double xmean, ymean;
		private double last_x, last_y;
		/// <summary>
		/// The mean estimates are stored for later use; values arrive through the X and Y targets,
		/// not through this item's own push methods.
		/// </summary>
		public CovarianceItem(double xmean_estimate, double ymean_estimate)
		{
			xmean = xmean_estimate; ymean = ymean_estimate;
		}

		/// <summary>
		/// Liefert einen IValueTarget<double>, der rein zu dem Zweck implementiert ist, die Werte der einen
		/// Zufallsvariablen zum CovarianceItem zu routen.
		/// </summary>
		public IValueTarget<double> GetXTarget()
		{
			// Each call returns a new router; all of them write into this same item.
			return new XVariable(this);
		}

		public IValueTarget<double> GetYTarget()
		{
			return new YVariable(this);
		}

		#region IValueTarget<double> Members

		public IValueTarget<double>[] Elements
		{
			get { return new IValueTarget<double>[] { this }; }
		}

		ILoopValue<double> IValueTarget<double>.AsLoopValue
		{
			get { return null; /*nicht als einfach schleifbarer Wert nutzbar*/}
		}

		public void PushRegular(double newValue)
		{
			throw new NotImplementedException();
		}

		#endregion

		#region ITarget Members

		public void PushAborted()
		{
			throw new NotImplementedException();
		}

		#endregion

		#region IResultTarget Members
		public IResultName ResultName
		{
			get { throw new NotImplementedException(); }
		}

		public void ProduceResult(ResultParam param)
		{
			throw new NotImplementedException();
		}

		/// <summary>
		/// This item asks to be invoked after a sequence, while its routers ask for ByValue.
		/// </summary>
		public TargetInvocation RequiredInvocation
		{
			get { return TargetInvocation.AfterSequence; }
		}

		#endregion

		public void ExtraInvocation(TargetInvocation action)
		{
			//no effect
		}

		public long MemoryEstimation(bool actual, int loops)
		{
			return 0;
		}

		#region Hilfsklasse

		/// <summary>
		/// ZweckKlasse, wird zur Abarbeitung des Algorithmus genutzt. Hierfür wird der jeweils andere Wert gemerkt (als double)
		/// </summary>
		// ReSharper disable InconsistentNaming
		private class Variable : IValueTarget<double>
		// ReSharper restore InconsistentNaming
		{
			protected readonly CovarianceItem cov;

			protected Variable(CovarianceItem cov)
			{
				this.cov = cov;
			}
			
			#region IValueTarget<double> Members

			public IValueTarget<double>[] Elements
			{
				get { return new IValueTarget<double>[] { this }; }
			}

			ILoopValue<double> IValueTarget<double>.AsLoopValue
			{
				get { return null; /*nicht als einfach schleifbarer Wert nutzbar*/}
			}

			/// <summary>
			/// The base writes the x slot; both subclasses override it, so the slot they fill is
			/// decided by which router was handed out.
			/// </summary>
			public virtual void PushRegular(double newValue)
			{
				cov.last_x = newValue;
			}

			#endregion

			#region ITarget Members

			public TargetInvocation RequiredInvocation
			{
				get { return TargetInvocation.ByValue; }
			}

			IResultName IResultItem.ResultName
			{
				// Forwards to the owner, whose ResultName throws NotImplementedException.
				get { return cov.ResultName; }
			}

			void IResultItem.ProduceResult(ResultParam param)
			{
				throw new NotImplementedException();
			}

			public void PushAborted()
			{
				throw new NotImplementedException();
			}

			#endregion

			public void ExtraInvocation(TargetInvocation action)
			{
				throw new NotImplementedException();
			}
			public long MemoryEstimation(bool actual, int loops)
			{
				return 0;
			}
		}

		private class XVariable : Variable
		{
			public XVariable(CovarianceItem cov) : base(cov) { }
			#region IValueTarget<double> Members
			public override void PushRegular(double newValue)
			{
				cov.last_x = newValue;
			}
			#endregion
		}

		private class YVariable : Variable
		{
			public YVariable(CovarianceItem cov) : base(cov) { }
			#region IValueTarget<double> Members
			public override void PushRegular(double newValue)
			{
				cov.last_y = newValue;
			}
			#endregion
		}
		#endregion
	}
}
