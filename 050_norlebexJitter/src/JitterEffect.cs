/*
 * Registers the Jitter factors with the drawing machinery, and only during permutation
 * initialization. Each factor gets one permutation-drawn allocator, named after the factor with
 * "_X" appended. When a correlation matrix was given, the matrix is registered too, and each
 * factor's draw is linked to it. The effect produces no staged action and dumps nothing.
 */
using System.Linq;
using System.CodeDom.Compiler;
using Evdavik;
using Evdavik.Distribution;
using Evdavik.Sim;
using Evdavik.Matrix;
using Evdavik.Destiny;
using Evdavik.Aggr;

namespace norlebex.Jitter
{
	public class JitterEffect : Effect
	{
		private readonly Uncertainty[] m_faktoren;
		private readonly KorrelationInitializer2 m_ki;

		public JitterEffect(Uncertainty[] faktoren, SparseMatrix korrelationen)
		{
			m_faktoren = faktoren;
			if (korrelationen != null)
				m_ki = new KorrelationInitializer2("Jitter", korrelationen, faktoren.Select(x => x.Name).ToArray());
		}

		public override void Initialize(Initializer ini)
		{
			if (ini.action == IniAction.Permutation)
			{
				if (m_ki?.Correlation != null)
					ini.destiny.RegisterA(m_ki.Correlation, Evdavik.Destiny.Destiny.DrawingType.Permutation, "Jitter-Korrelation");

				foreach (var faktor in m_faktoren)
				{
					Int<Dispenser> fa = ini.destiny.RegisterA(faktor.Def.CreateAllocator(), Evdavik.Destiny.Destiny.DrawingType.Permutation, AllocationType.Default, faktor.Name + "_X");
					// Without a correlation matrix m_ki is null, so no correlation is created for
					// the factor.
					m_ki?.CreateKorrelation(faktor.Name, ini.destiny, fa);
				}
			}
		}

		public override IAction CreateStagedAction(ActionCreateParam param)
		{
			return null;
		}

		public override void Dump(IndentedTextWriter writer)
		{
		}
	}
}
