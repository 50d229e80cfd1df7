/*
 * Finds, for each target position of a ZFactory, the x in a given range at which a monotone
 * function reaches that position's Zielwert, and fills Result from the constructor. The range is
 * sampled once at factory.Steps intervals. AnalyseIncrease then marks each output on those samples
 * as rising, falling, flat or indeterminate, and a falling output is searched through a negated
 * clone of its position. AnalyseArray brackets the target between neighbouring samples and
 * resamples that bracket through FillArray, recursing up to depth 30. Sentinel points mark the
 * cases that cannot be searched: NaN for an empty range or no result, positive infinity for flat
 * or indeterminate outputs, and negative infinity when root.InRange rejects the position.
 */
namespace norlebex.Risiken.Zielwert
{
	using System;
	using System.Collections.Generic;
	using System.Linq;

	using Evdavik.Numerics;
	using Evdavik.Properties;

	public class FinderStetig
	{
		readonly IZielwertfunction fn;
		readonly ZFactory factory;

		public readonly ResultOneÄnderungspositionOnePeriod Result;


		/// <summary>
		/// If the first and last samples of an array differ by less than this, AnalyseArray gives
		/// up with null.
		/// </summary>
		readonly double YTolerance = 1e-6;
		readonly double XTolerance;

		public FinderStetig(string xname, double orgvalue, double min, double max,
			ZFactory factory, IZielwertfunction fn)
		{
			this.factory = factory;
			this.fn = fn;
			// Stop width for refinement, scaled to the original value but never below 1e-6:
			// orgvalue 5000 gives 0.005, while orgvalue 0.2 or a negative value gives 1e-6.
			XTolerance = Math.Max(orgvalue, 1) / 1e6;

			List<KeyValuePair<ZLimitedPosition, ZPoint>> results = new List<KeyValuePair<ZLimitedPosition, ZPoint>>();


			// An empty range has nothing to search, so every position gets a NaN point and Result
			// is set before returning.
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
			// The samples are taken once and shared by all positions; only the refinement arrays
			// are built per position.
			ZArray root = InitialStep(min, max).root;

			// Holds one Increase per Y index, looked up below by each position's ZPositionIndex.
			var reverted = fn.AnalyseIncrease(root);

			for (int i = 0; i < factory.Positions.Length; i++)
			{
				if (i > 0)
				{
					// Clears the Furcation links that FillArray hung on the root's elements while
					// the previous position was refined.
					for (int j = 0; j < root.Elements.Length; j++)
						root.Elements[j].Furcation = null;
				}
				ZLimitedPosition pos = factory.Positions[i];
				Increase inc = reverted[pos.ZPositionIndex];
				if ((inc == Increase.Flat) || (inc == Increase.Indeterminate))
				{
					results.Add(new KeyValuePair<ZLimitedPosition, ZPoint>(pos, new ZPoint(double.PositiveInfinity)));
					continue;
				}
				if (inc == Increase.Falling)
				{
					// Cloning leaves factory.Positions unchanged, and results are still keyed by
					// the original position so that lookups by its Zielwert match.
					pos = (ZLimitedPosition)pos.Clone();
					pos.Negate();
				}
				if (root.InRange(pos))
				{
					ZElement elem = AnalyseArray(0, pos, root);
					if (elem == null)
						results.Add(new KeyValuePair<ZLimitedPosition, ZPoint>(factory.Positions[i], new ZPoint(double.NaN)));
					else
					{
						double valueY = elem.Y[pos.ZPositionIndex];
						// The element's X is reported as found; Y and every named Ziel value are
						// sign-flipped for the indexes that AnalyseIncrease marked Falling.
						ZPoint result = new ZPoint(elem.X,
							reverted[pos.ZPositionIndex] == Increase.Falling ? -valueY : valueY,
							factory.Ziele
								.Select(x => new KeyValuePair<string, double>(x.Name, reverted[x.Index] == Increase.Falling ? -elem.Y[x.Index] : elem.Y[x.Index])));
						results.Add(new KeyValuePair<ZLimitedPosition, ZPoint>(factory.Positions[i], result));
					}

				}
				else
					results.Add(new KeyValuePair<ZLimitedPosition, ZPoint>(factory.Positions[i], new ZPoint(double.NegativeInfinity)));
			}
			Result = new ResultOneÄnderungspositionOnePeriod(xname, orgvalue, results.ToArray());
		}

		/// <summary>
		/// Each call builds a fresh element at x and lets fn fill its Y values, which is one full
		/// function evaluation.
		/// </summary>
		ZElement GetElement(double x)
		{
			ZElement result = factory.CreateElement(x);
			fn.GetFunctionValue(result);
			return result;
		}

		ZList InitialStep(double min, double max)
		{
			// The end samples go to CreateArray and the loop fills the interior indices 1 to
			// Steps-1; for example, min 0, max 10 and Steps 4 evaluate x 2.5, 5 and 7.5.
			ZArray root = factory.CreateArray(GetElement(min), GetElement(max));
			ZList result = new ZList { root = root };
			Step stepper = new Step(min, max, factory.Steps);

			for (int i = 1; i < factory.Steps; i++)
				root.Elements[i] = GetElement(stepper[i]);

			return result;
		}

		ZArray FillArray(ZElement von, ZElement bis)
		{
			// The bracket ends reuse cloned numbers of the existing elements, so only the Steps-1
			// interior points are evaluated again.
			ZArray result = factory.CreateArray(
				von.CloneNumbers(),
				bis.CloneNumbers());
			// Links the lower bracket element to its refinement array.
			von.Furcation = result;
			Step stepper = new Step(von.X, bis.X, factory.Steps);

			for (int i = 1; i < factory.Steps; i++)
				result.Elements[i] = GetElement(stepper[i]);

			return result;
		}

		/// <summary>
		/// Expects the values for lpos to ascend across arr. Returns null at depth 30 or when the
		/// ends are non-finite or flat, and throws when Zielwert lies outside the end values or
		/// when a sample drops below its predecessor.
		/// </summary>
		ZElement AnalyseArray(int depth, ZLimitedPosition lpos, ZArray arr)
		{
			int start = -1;
			int finish = arr.Elements.Length - 1;
			if (depth == 30)
			{
				return null;
			}
			double lastY = arr[0, lpos];
			double curY = arr[finish, lpos];
			if (lastY.IsNaNOrInfinity() || curY.IsNaNOrInfinity())
				return null;
			if (Math.Abs(lastY - curY) < YTolerance)
				return null;
			if (lpos.Zielwert < lastY)
				throw new InvalidOperationException("Wert kann nicht erreicht werden");
			if (lpos.Zielwert > curY)
				throw new InvalidOperationException("Wert kann nicht erreicht werden");

			// When the loop ends, works holds the first sample at or above Zielwert and lastY
			// holds the sample before it.
			double works = 0;
			for (int i = 1; i < arr.Elements.Length; i++)
			{
				works = arr[i, lpos];
				if (lastY > works)
					throw new InvalidOperationException("function nicht stetig");
				if (lpos.Zielwert <= works)
				{
					start = i - 1;
					finish = i;
					break;
				}
				lastY = works;
			}

			if (start < 0)
				throw new InvalidOperationException();
			// Example: samples 1, 3 and 6 with Zielwert 4 break at i 2, giving start 1, finish 2
			// and startDiff |3-4| = 1.
			double startDiff = Math.Abs(lastY - lpos.Zielwert);

			// Within ToleranceY of the lower sample, the closer of the two bracket ends is
			// accepted without further refinement.
			if (startDiff < lpos.ToleranceY)
			{
				double otherDiff = Math.Abs(works - lpos.Zielwert);
				return arr.Elements[otherDiff < startDiff ? finish : start];
			}
			ZElement elemBefore = arr.Elements[start];
			ZElement elemAfter = arr.Elements[finish];
			// A bracket narrower than XTolerance is reported by its lower end.
			if (elemAfter.X - elemBefore.X < XTolerance)
				return elemBefore;
			ZArray arr2 = FillArray(elemBefore, elemAfter);
			return AnalyseArray(depth + 1, lpos, arr2);
		}

		/// <summary>
		/// Divides von to bis into steps equal intervals; index steps returns bis itself, so the
		/// last point carries no rounding from the multiplication.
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
}
