/*
 * Hands out random names from a list and appends 1, 2, … until the result is unused since the last
 * Reset. EmptyNamer returns empty strings instead.
 */
using System;
using System.Collections.Generic;


namespace norlebex.Immo.Simulation
{
	public class Namer
	{
		string[] names;
		Random rnd;
		HashSet<string> used;

		public Namer(string[] names)
		{
			this.names = names;
			rnd = new Random();
			used = new HashSet<string>();
		}

		public Namer(string[] names, Random rnd)
		{
			this.names = names;
			this.rnd = rnd;
			used = new HashSet<string>();
		}

		public virtual string Next()
		{
			string name = names[rnd.Next(names.Length)];
			string add = string.Empty;

			// If Oak and Oak1 are taken, the loop yields Oak2.
			for (int i = 1; !used.Add(name + add); )
				add = (i++).ToString();

			return name + add;
		}

		public void Reset()
		{
			used.Clear();
		}
	}

	public class EmptyNamer : Namer
	{
		public EmptyNamer() : base(null) { }

		public override string Next()
		{
			return string.Empty;
		}
	}
}
