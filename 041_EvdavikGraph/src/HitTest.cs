/*
 * Collects the objects found at a point in document coordinates, together with a transform and the
 * areas searched. Results are added one at a time and ordered by Sort through HitTestResult's
 * comparison: higher Area values first, then deeper objects first, with edges counted deepest.
 */
using System;
using System.Collections.Generic;

using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

namespace Evdavik.Graph
{
	using Matrix = System.Drawing.Drawing2D.Matrix;
    public class HitTestInfo
    {
        public PointF DocumentLocation { get; }
        public Matrix Transform { get; }
        public HitAreas HitSearch { get; }
        public List<HitTestResult> Results { get; private set; }

        public HitTestInfo(PointF DocumentLocation, Matrix transform,
                           HitAreas SearchFor, int Tolerance)
        {
            Transform = transform;
            this.DocumentLocation = DocumentLocation;
            HitSearch = SearchFor;
            // Results stays null until the first AddResult; ResultCount then reports 0 and Sort
            // does nothing, but code reading Results directly must handle null.
            Results = null;
        }
        public int ResultCount => (Results == null ? 0 : Results.Count);

        public void AddResult(HitTestResult result)
        {
            if (Results == null)
                Results = new List<HitTestResult>(1);
            Results.Add(result);
        }
        public void Sort()
        {
            if (Results != null)
                Results.Sort();
        }
    }

    public class HitTestResult : IComparable
    {
        public int Param { get; }
        public GraphObject Result { get; }
        public HitAreas Area { get; }
        public Cursor Cursor { get; }
        /// <summary>
        /// Constructors without a param leave Param at 0, and those without a cursor leave Cursor
        /// null.
        /// </summary>
        public HitTestResult(GraphObject result, HitAreas area)
        {
            Result = result;
            Area = area;
            Cursor = null;
        }
        public HitTestResult(GraphObject result, HitAreas area, int param)
        {
            Result = result;
            Area = area;
            Cursor = null;
            Param = param;
        }
        public HitTestResult(GraphObject result, HitAreas area, Cursor cursor)
        {
            Result = result;
            Area = area;
            Cursor = cursor;
        }
        public HitTestResult(GraphObject result, HitAreas area, int param, Cursor cursor)
        {
            Result = result;
            Area = area;
            Cursor = cursor;
            Param = param;
        }

        int IComparable.CompareTo(object obj)
        {
            HitTestResult result2 = (HitTestResult)obj;
            // Subtracting this Area from the other's sorts descending: this Area 4 against other 1
            // gives 1 - 4 = -3, so this result comes first.
            int d = (int)result2.Area - (int)Area;
            if (d == 0)
                return result2.Deepness - Deepness;
            else
                return d;
        }
        /// <summary>
        /// Edges get int.MaxValue, so among results of equal Area they sort ahead of every other
        /// object.
        /// </summary>
        protected int Deepness => Result is EdgeObj ? int.MaxValue : Result.Styles.Deepness;
    }
}
