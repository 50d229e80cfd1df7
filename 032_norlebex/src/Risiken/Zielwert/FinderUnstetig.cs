/*
 * Finds, for each target position of a ZFactory, an x in a range at which a function that need not
 * be monotone or defined everywhere reaches the position's Zielwert, and fills Result from the
 * constructor. The range is sampled once. AnalyseArray then picks a bracket of neighbouring
 * samples that arr.InRange accepts and resamples it through FillArray, recursing up to depth 30.
 * Unlike FinderStetig, a target it cannot reach becomes a NaN point instead of an exception.
 * ZPoint holds each outcome: the x found, the position's value there and the values of all named
 * Ziele.
 */
namespace norlebex.Risiken.Zielwert
{
	using System;
	using System.Collections.Generic;

	using Evdavik.Numerics;
	using Evdavik.Properties;
	using System.Linq;

	public class FinderUnstetig
	{
		readonly IZielwertfunction fn;
		readonly ZFactory factory;

		public readonly ResultOneÄnderungspositionOnePeriod Result;


		readonly double YTolerance = 1e-6;
		readonly double XTolerance;
		/// <summary>
		/// Kept so that a sample can be chosen when the function is flat within the target range.
		/// </summary>
		readonly double orgvalue;

		public FinderUnstetig(string xname, double orgvalue, double min, double max,
			ZFactory factory, IZielwertfunction fn)
		{
			this.factory = factory;
			this.fn = fn;
			XTolerance = Math.Max(orgvalue, 1) / 1e6;
			this.orgvalue = orgvalue;

			List<KeyValuePair<ZLimitedPosition, ZPoint>> results = new List<KeyValuePair<ZLimitedPosition, ZPoint>>();

			if (min == max)
			{
				for (int i = 0; i < factory.Positions.Length; i++)
				{
					ZLimitedPosition pos = factory.Positions[i];
					results.Add(new KeyValuePair<ZLimitedPosition, ZPoint>(pos, new ZPoint(double.NaN)));
				}
				Result = new ResultOneÄnderungspositionOnePeriod(xname, orgvalue, results.ToArray());
				return;
			}

			// The samples are shared by all positions; only the refinement arrays are built per
			// position.
			ZList root = InitialStep(min, max);
			for (int i = 0; i < factory.Positions.Length; i++)
			{
				if (i > 0)
				{
					// Clears the Furcation links that FillArray set on root elements during the
					// previous position's search.
					for (int j = 0; j < root.root.Elements.Length; j++)
						root.root.Elements[j].Furcation = null;
				}
				ZLimitedPosition pos = factory.Positions[i];
				ZElement elem = AnalyseArray(0, pos, root.root);
				if (elem == null)
					results.Add(new KeyValuePair<ZLimitedPosition, ZPoint>(factory.Positions[i], new ZPoint(double.NaN)));
				else
				{
					double yvalue = elem.Y[pos.ZPositionIndex];

					// Values are reported as fn produced them; this finder does not analyse
					// direction, so no sign is flipped.
					ZPoint result = new ZPoint(elem.X, yvalue,
						factory.Ziele
							.Select(x => new KeyValuePair<string, double>(x.Name, elem.Y[x.Index])));
					results.Add(new KeyValuePair<ZLimitedPosition, ZPoint>(factory.Positions[i], result));
				}
			}
			Result = new ResultOneÄnderungspositionOnePeriod(xname, orgvalue, results.ToArray());
		}

		ZElement GetElement(double x)
		{
			ZElement result = factory.CreateElement(x);
			fn.GetFunctionValue(result);
			return result;
		}

		ZList InitialStep(double min, double max)
		{
			ZArray root = factory.CreateArray(GetElement(min), GetElement(max));
			ZList result = new ZList { root = root };
			Step stepper = new Step(min, max, factory.Steps);

			for (int i = 1; i < factory.Steps; i++)
				root.Elements[i] = GetElement(stepper[i]);

			return result;
		}

		ZArray FillArray(ZElement von, ZElement bis)
		{
			ZArray result = factory.CreateArray(
				von.CloneNumbers(),
				bis.CloneNumbers());
			von.Furcation = result;
			Step stepper = new Step(von.X, bis.X, factory.Steps);

			for (int i = 1; i < factory.Steps; i++)
				result.Elements[i] = GetElement(stepper[i]);

			return result;
		}

		/// <summary>
		/// Returns null at depth 30, when lpos has no valid sample, or when the function is flat
		/// outside ZielwertRange.
		/// </summary>
		ZElement AnalyseArray(int depth, ZLimitedPosition lpos, ZArray arr)
		{
			if (depth == 30)
			{
				return null;
			}
			// The search only spans the indices that FirstValid and LastValid report; a negative
			// index means there are none.
			int vfirst = arr.FirstValid(lpos);
			int vlast = arr.LastValid(lpos);
			if ((vfirst < 0) || (vlast < 0))
				return null;
			double firstY = arr[vfirst, lpos];
			double lastY = arr[vlast, lpos];

			if (Math.Abs(firstY - lastY) < YTolerance)
			{
				// If the function is flat inside the target range, any sample qualifies, so the
				// one closest to orgvalue is taken: samples at 0, 5 and 10 with orgvalue 4 give x
				// 5. A null range counts as not containing the value.
				if (lpos.ZielwertRange?.Contains(firstY) ?? false)
					return arr.Elements.MinElement(x => Math.Abs(x.X - orgvalue));
				return null;
			}

			// Keeps one pair accepted by InRange. On a later match, the four Ys of the kept pair
			// and the new pair are compared, and the new pair wins when it holds the smallest. For
			// example, a kept pair 5, 8 and a new pair 2, 9 put the minimum at index 2, so the new
			// pair is taken.
			int firstIncrease = -1;
			for (int i = vfirst + 1; i <= vlast; i++)
				if (arr.InRange(lpos, i - 1, i))
				{
					if (firstIncrease < 0)
						firstIncrease = i;
					else
					{
						int l = new double[] { arr[firstIncrease - 1, lpos], arr[firstIncrease, lpos], arr[i - 1, lpos], arr[i, lpos] }.IndexOfMin();
						if (l >= 2)
							firstIncrease = i;
					}
				}
			// Without a strict bracket, the first pair or else the last pair is accepted when
			// InRangeTolerant allows it; otherwise the search gives up.
			if (firstIncrease < 0)
			{
				if (arr.InRangeTolerant(lpos, vfirst, vfirst + 1))
					firstIncrease = vfirst + 1;
				else if (arr.InRangeTolerant(lpos, vlast - 1, vlast))
					firstIncrease = vlast;
				else
					return null;
			}
			ZElement elemBelow = arr.Elements[firstIncrease - 1];
			ZElement elemAbove = arr.Elements[firstIncrease];
			// Within ToleranceY of the lower element, the closer of the two bracket ends is
			// returned without refining.
			double myDiff = Math.Abs(elemBelow.Y[lpos.ZPositionIndex] - lpos.Zielwert);
			if (myDiff < lpos.ToleranceY)
			{
				if (Math.Abs(elemAbove.Y[lpos.ZPositionIndex] - lpos.Zielwert) < myDiff)
					return elemAbove;
				return elemBelow;
			}
			// Math.Abs keeps this check valid when the samples run from a larger x to a smaller
			// one.
			if (Math.Abs(elemAbove.X - elemBelow.X) < XTolerance)
				return elemBelow;
			ZArray arr2 = FillArray(elemBelow, elemAbove);
			return AnalyseArray(depth + 1, lpos, arr2);
		}

		/// <summary>
		/// Splits von to bis into steps equal intervals; index steps yields bis exactly.
		/// </summary>
		struct Step
		{
			readonly double stepwidthX;
			readonly double von;
			readonly double bis;
			readonly int steps;

			public Step(double vonX, double bisX, int steps)
			{
				this.steps = steps;
				this.stepwidthX = (bisX - vonX) / steps;
				this.von = vonX;
				this.bis = bisX;
			}

			public double this[int index]
			{
				get
				{
					if ((index < 0) || (index > steps))
						throw new InvalidOperationException();
					if (index == steps)
						return bis;
					return von + index * stepwidthX;
				}
			}
		}
	}

	/// <summary>
	/// Holds one search outcome: the x found, the target position's value there and every named
	/// Ziel value at that x.
	/// </summary>
	public class ZPoint
	{
		public double X { get; }

		public double Y { get; }

		public KeyValuePair<string, double>[] AllYValues { get; }

		/// <summary>
		/// Sentinel form: the same value goes into both X and Y and AllYValues stays null, so
		/// callers must check before enumerating it.
		/// </summary>
		public ZPoint(double xy)
		{
			X = xy;
			Y = xy;
			AllYValues = null;
		}

		public ZPoint(double x, double y, IEnumerable<KeyValuePair<string, double>> allYValues)
		{
			X = x;
			Y = y;
			// ToArray runs the caller's Select right away, so the values are taken from the
			// element at construction.
			AllYValues = allYValues.ToArray();
		}


		public bool IsValid => Y.IsNumber();
	}
}
