using System;
using System.Collections.Generic;
using Evdavik.Destiny;
using Evdavik.Matrix;

namespace Evdavik.Aggr
{
	/// <summary>
	/// Correlates the standard-normal draws of named factors: the correlation drawing takes one
	/// independent normal per factor, each factor's draw is then replaced by its row of the
	/// Cholesky factor of the correlation matrix times that vector.
	/// </summary>
	public class KorrelationInitializer2
	{
		private readonly string m_name;
		private readonly Dictionary<string, int> m_index;
		private readonly double[,] m_chol;
		private readonly CorrelationDraw m_draw;
		private readonly bool[] m_correlated;

		public KorrelationInitializer2(string name, SparseMatrix korrelationen, string[] faktoren)
		{
			m_name = name;
			m_index = new Dictionary<string, int>(StringComparer.OrdinalIgnoreCase);
			for (int i = 0; i < faktoren.Length; i++) m_index[faktoren[i]] = i;
			int n = faktoren.Length;
			var c = new double[n, n];
			m_correlated = new bool[n];
			for (int i = 0; i < n; i++)
				for (int j = 0; j < n; j++)
				{
					c[i, j] = i == j ? 1.0 : (korrelationen.HasElement(faktoren[i], faktoren[j]) ? korrelationen[faktoren[i], faktoren[j]] : 0.0);
					if (i != j && c[i, j] != 0.0) { IsEmpty = false; m_correlated[i] = true; }
				}
			if (n == 0) IsEmpty = true;
			if (IsEmpty) return;
			m_chol = Cholesky(c);
			m_draw = new CorrelationDraw(n);
		}

		public bool IsEmpty { get; } = true;

		/// <summary>The drawing of the independent normals; null when there is nothing to correlate.</summary>
		public IAllocator Correlation => m_draw;

		/// <summary>
		/// Puts the correlated standard normal in front of the factor's own drawing, which then
		/// scales it (a normal drawing that accepts a normal input). Factors that correlate with
		/// none of the others, or whose drawing takes no normal input, keep their own draws.
		/// </summary>
		public void CreateKorrelation(string faktor, Evdavik.Destiny.DestinyComposer destiny, Int<Dispenser> index)
		{
			if (IsEmpty || !m_index.TryGetValue(faktor, out int row) || !m_correlated[row]) return;
			var own = destiny.GetLastGenerationProvider(index);
			if (own == null || (own.AllocationType & AllocationType.InputNormal) == 0) return;
			destiny.GetDispenser(index).InsertAllocator(Dispenser.GenerationOrder.Prepend, new FactorCorrelation(this, row) { Index = index },
				AllocationType.Drawing | AllocationType.OutputNormal, Evdavik.Destiny.Destiny.Drawing.PerPeriod);
		}

		internal static double[,] Cholesky(double[,] a)
		{
			int n = a.GetLength(0);
			var l = new double[n, n];
			for (int i = 0; i < n; i++)
				for (int j = 0; j <= i; j++)
				{
					double s = a[i, j];
					for (int k = 0; k < j; k++) s -= l[i, k] * l[j, k];
					if (i == j)
					{
						if (s <= 0) throw new InvalidOperationException("Korrelationsmatrix nicht positiv definit");
						l[i, i] = Math.Sqrt(s);
					}
					else l[i, j] = s / l[j, j];
				}
			return l;
		}

		private class CorrelationDraw : IAllocator, ISampleBufferProvider
		{
			private readonly int m_n;
			private readonly StandardNormalDistribution m_normal = new StandardNormalDistribution();
			[ThreadStatic] private static Dictionary<CorrelationDraw, double[]> t_z;

			public CorrelationDraw(int n) { m_n = n; }
			public Int<Dispenser> Index { get; set; } = Int<Dispenser>.Invalid;
			public AllocationType AllocationType => AllocationType.Drawing;

			internal double[] Z => (t_z ?? (t_z = new Dictionary<CorrelationDraw, double[]>())).TryGetValue(this, out var z) ? z : (t_z[this] = new double[m_n]);

			private void Draw(IDispensation sample)
			{
				var z = Z;
				for (int i = 0; i < m_n; i++) z[i] = m_normal.Draw();
				sample[Index] = z[0];
			}

			public AllocationSkill GetAllocationSkill(AllocationType type, IDispensation disp) => new AllocationSkill(AllocationType.Drawing, Draw);
			public ISampler CreateBuffer(Evdavik.Sim.ICompetence cp) => new SimpleSampler(new Evdavik.Sim.Competence() { thread = cp.thread });
			public SamplerStyle StyleOfSampler => SamplerStyle.SimpleDouble;
		}

		private class FactorCorrelation : IAllocator
		{
			private readonly KorrelationInitializer2 m_ki;
			private readonly int m_row;

			public FactorCorrelation(KorrelationInitializer2 ki, int row) { m_ki = ki; m_row = row; }
			public Int<Dispenser> Index { get; set; } = Int<Dispenser>.Invalid;
			public AllocationType AllocationType => AllocationType.Drawing | AllocationType.OutputNormal;

			/// <summary>The factor's standard normal: its row of the Cholesky factor times the independent normals.</summary>
			private void Draw(IDispensation sample)
			{
				var z = m_ki.m_draw.Z;
				double v = 0;
				for (int k = 0; k <= m_row; k++) v += m_ki.m_chol[m_row, k] * z[k];
				sample[Index] = v;
			}

			public AllocationSkill GetAllocationSkill(AllocationType type, IDispensation disp) => new AllocationSkill(AllocationType.Drawing | AllocationType.OutputNormal, Draw);
		}
	}
}
