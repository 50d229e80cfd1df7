/*
 * Adds Cabinet-valued grenze and potenz to VerteilungMetaNormal and appends them to the base
 * description; both setters raise PropertyChanged on every assignment.
 */
using System.Xml;
using System.Xml.Serialization;
// using Evdavik.Base;

namespace Evdavik.Distribution
{
    public class VerteilungMetaParetoNormal : VerteilungMetaNormal
    {
        public VerteilungMetaParetoNormal() : base()
        {
        }

        /// <summary>
        /// Unlike VerteilungMetaDreieck these getters create nothing, so an unset grenze or potenz
        /// shows as empty text, and the 0.#% format only applies if Cabinet accepts format strings.
        /// </summary>
        public override string Description(Evdavik.Formatting.INumberConvertible<double> currency)
        {
            return string.Format("{0}, ab {1:0.#%}-Quantil Pareto verteilt Potenz ={2}",
                base.Description(currency),
                grenze,
                potenz);
        }

        public Cabinet grenze
        {
            get
            {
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

        private Cabinet m_grenze;
        private Cabinet m_potenz;
    }
}
