/*
 * Random subclasses that turn their own uniform numbers into normal variates through the inverse
 * of the standard normal distribution. NormalZufallSaving also keeps the last returned value,
 * readable through Current, together with the standard normal quantile it came from.
 */
using System;

namespace Evdavik.Destiny
{
    public class NormalZufall : Random
    {
        public NormalZufall(int seed) : base(seed)
        {
        }
        public double N01()
        {
            double u;
            // NextDouble can return 0, whose quantile is negative infinity, so 0 is drawn again.
            do u = NextDouble(); while (u == 0);
            return norm.qnorm(u);
        }
        public double NPositiv(double mu, double sigma)
        {
            // Here 0 is not excluded: with positive sigma its infinite quantile ends in the clamp
            // to 0. A NaN result passes the test and is returned.
            double h = mu + sigma * norm.qnorm(NextDouble());
            if (!(h < 0))
                return h;
            return 0;
        }
        public static double NormInv(double x, double mu, double sigma)
        {
            return mu + sigma * norm.qnorm(x);
        }
        public static double LogNormInv(double x, double mu, double sigma)
        {
            return Math.Exp(mu + sigma * norm.qnorm(x));
        }
        public double NMy0(double sigma)
        {
            double u;
            do u = NextDouble(); while (u == 0);
            return sigma * norm.qnorm(u);
        }
        public double NPositivMy1(double sigma)
        {
            // Same as NPositiv with mean 1; sigma 0.2 and a quantile of -6 give -0.2, which is
            // clamped to 0.
            double h = 1.0 + sigma * norm.qnorm(NextDouble());
            if (!(h < 0))
                return h;
            return 0;
        }
    }
    public class NormalZufallSaving : Random
    {
        protected double m_last;
        protected double m_lastqnorm;

        public NormalZufallSaving(int seed) : base(seed)
        {
        }
        public double N(double mu, double sigma)
        {
            double u;
            do u = NextDouble(); while (u == 0);
            m_lastqnorm = norm.qnorm(u);
            return m_last = mu + sigma * m_lastqnorm;
        }
        public double NPositiv(double mu, double sigma)
        {
            m_lastqnorm = norm.qnorm(NextDouble());
			m_last = mu + sigma * m_lastqnorm;
			if(m_last < 0)
				m_last = 0;

            return m_last;
        }
        public double Current()
        {
            // Returns 0 before the first draw.
            return m_last;
        }
        public double NMy0(double sigma)
        {
            double u;
            do u = NextDouble(); while (u == 0);
            m_lastqnorm = norm.qnorm(u);
            return m_last= sigma * m_lastqnorm;
        }
        public double NPositivMy1(double sigma)
        {
            m_lastqnorm = norm.qnorm(NextDouble());
            m_last= 1.0 + sigma * m_lastqnorm;
			if(m_last < 0)
				m_last = 0;

            return m_last;
        }
    }
}
