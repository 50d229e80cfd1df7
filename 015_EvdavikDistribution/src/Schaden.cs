using Evdavik.Destiny;

namespace Evdavik.Distribution
{
	/// <summary>
	/// Der Schaden beschreibt die relevanten Eigenschaften, die die Abarbeitungsmethode
	/// fuer eine Schadensposition beschreibt.
	/// Üblicherweise wird diese Methode ueber eine Schadensverteilung bestimmt, und die 
	/// Verteilung kann auch direkt angegeben werden.
	/// </summary>
	public sealed class Schaden : ISchadensverteilung
	{
		/// <summary>
		/// Gibt die Abarbeitungsvorschrift des Schadens an.
		/// </summary>
		public IAllocator Allocator
		{
			get;
		}

		/// <summary>
		/// Gibt die Schadenspositionsverteilung an.
		/// </summary>
		public IDistribution Distribution 
		{
			get;
		}

		/// <summary>
		/// Initialisierer, der die Eigenschaften aus eipem Allocator ableitet.
		/// </summary>
		/// <param name="sch">Abarbeitungsmethode, die diesen Schaden korrekt beschreibt.</param>
		public Schaden(IAllocator sch)
		{
			Allocator=sch;
			// Checked first, so an allocator that is also a distribution is its own distribution,
			// even if it is also a GenericAllocator.
			if (sch is IDistribution)
			{
				// wenn der IAllocator ein IDistribution implementiert, also eine Schadensverteilung
				// beschreibt, dann verwendet der Schaden diese als eine entsprechende Schadensverteilung.
				Distribution=sch as IDistribution;
				return;
			}
			if (sch is GenericAllocator)
			{
				Distribution=(sch as GenericAllocator).Distribution;
				return;
			}
			// Any other allocator type leaves Distribution null; ToString prints "null" for it.
			if (sch is NormalAllocation)
			{
				Distribution=(sch as NormalAllocation).Distribution;
			}
		}

		/// <summary>
		/// Initialisierer mit expliziter Verteilung
		/// </summary>
		/// <param name="sch">Abarbeitungsmethode, die diesen Schaden korrekt beschreibt.</param>
		/// <param name="dist">Schadensverteilung, die diesen Schaden korrekt beschreibt.</param>
		public Schaden(IAllocator sch,IDistribution dist)
		{
			// Neither argument is checked, so Allocator and Distribution need not describe the
			// same loss.
			Allocator=sch;
			this.Distribution=dist;
		}

		/// <summary>
		/// Initialisierer mit expliziter Verteilung
		/// </summary>
		/// <param name="dist">Schadensverteilung, die diesen Schaden korrekt beschreibt.</param>
		public Schaden(IDistribution dist)
		{
			// A plain distribution always gets a GenericAllocator wrapper, so Allocator is never
			// null here.
			Allocator=new GenericAllocator(dist);
			this.Distribution=dist;
		}

		/// <summary>
		/// Für das Debugging
		/// </summary>
		/// <returns>die beiden Namen der Allocation und der Distribution</returns>
		public override string ToString()
		{
			string A = Allocator == null ? "null" : Allocator.ToString();
			string D = Distribution == null ? "null" : Distribution.ToString();
			return string.Format("A:={0} D:={1}",A,D);
		}
	}
}
