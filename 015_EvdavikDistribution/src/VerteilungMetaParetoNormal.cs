/*
 * Adds the Pareto tail settings grenze and potenz to the meta-normal base as Cabinet values. They
 * are not created on read, and the setters notify on every assignment.
 */
using System.ComponentModel;
using System.Xml.Serialization;

using teldarel.common;

using Evdavik;
using Evdavik.Framework;

 namespace Evdavik.Distribution
{
	public class VerteilungMetaParetoNormal : VerteilungMetaNormal
	{
		private Cabinet m_grenze;
		private Cabinet m_potenz;

		public VerteilungMetaParetoNormal()
		{

		}

		public override string Description(currency currency)
		{

			return string.Format("{0}, ab {1:0.#%}-Quantil Pareto verteilt Potenz ={2}", base.Description(currency), this.grenze, this.potenz);
		}

		public Cabinet grenze
		{
			get
			{
				// Unlike the Cabinets of the triangular class, this getter can return null until a
				// value is set.
				return m_grenze;
			}
			set
			{
				m_grenze = value;
				OnPropertyChanged("grenze");
			}
		}
		public Cabinet potenz
		{
			get
			{
				return m_potenz;
			}
			set
			{
				m_potenz = value;
				OnPropertyChanged("potenz");
			}
		}
	}
}
