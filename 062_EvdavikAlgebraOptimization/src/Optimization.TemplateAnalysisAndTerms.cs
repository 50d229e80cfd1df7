/*
 * Analyzes a cloned property template for optimization and rewrites arithmetic expression trees.
 * TemplateAnalysis2 keeps every property analysis in a case-insensitive name map and sorts them
 * into used, used-executable and unused lists, which Ignore and ReplaceItem keep in step, while
 * ComputeRank and AllDependingFrom walk the DependsFrom and BaseFor links between entries. Vorjahr
 * seeds predecessor items from another provider's template. FunctionTree turns an executable's
 * postfix operator list into a tree, and Compose flattens it back. AddTerm and ProductTerm flatten
 * nested sums or products into signed FunctionArgument lists, fold constants in Shorten using each
 * argument's state from Analyze, and Rebuild joins the list back into one tree.
 */
using System;
using Evdavik.Algebra;
using System.Reflection;
using System.Collections.Generic;
using System.Diagnostics;
using Evdavik.Properties;
using Evdavik.Compiler;
using Evdavik.Numerics;
using System.Linq;
using Evdavik.Algebra.Optimization.Terms;

namespace Evdavik.Algebra.Optimization
{
    public sealed class TemplateAnalysis2
    {
        public readonly PropertyTemplate original;
        public readonly PropertyTemplate temporary;
        public PropertyTemplate m_optimized ;

        /// <summary>
        /// Keyed by property name without regard to case, so names differing only in case collide;
        /// entries stay here even after Ignore moves them to m_unused.
        /// </summary>
        readonly Dictionary<string,PropertyAnalysis2> m_all = new Dictionary<string,PropertyAnalysis2>(System.StringComparer.InvariantCultureIgnoreCase);
        readonly List<PropertyAnalysis2> m_unused = new List<PropertyAnalysis2>();
        readonly List<PropertyAnalysis2> m_usedexecutable = new List<PropertyAnalysis2>();
        readonly List<PropertyAnalysis2> m_used = new List<PropertyAnalysis2>();

        /// <summary>
        /// Keeps the clone as the working copy that gets rewritten, clears LockAttributes on each
        /// of its sub-templates so their attributes can be changed, and passes this analysis with
        /// the clone to factory.CreateItems.
        /// </summary>
        public TemplateAnalysis2 (PropertyTemplate original, PropertyProvider JAParameter, ItemFactory factory)
        {
            this.original = (PropertyTemplate)original.SourceTemplate;
            this.temporary = original.Clone ();
            this.temporary.Name = string.Format ("Temporary Source Clone of {0} for Optimized Template", original.Name);
            foreach (var item in this.temporary.GetTemplates()) {
                item.LockAttributes = false;
            }
            factory.CreateItems (this, this.temporary, JAParameter);
        }

        /// <summary>
        /// The template is initialized before dependencies are updated; the used list is copied
        /// with ToList so that entries can leave m_used during the loop without breaking the
        /// enumeration, and any failure is rethrown with the offending property name.
        /// </summary>
        public void Initialize()
        {
            temporary.Initialize();
            foreach (var item in Used.ToList()) {
                try {
                 item.Item.UpdateDependencies (this, item);
                 } catch (Exception e) {
                    throw new InvalidProgramException ("invalid initialization on " + item.name, e); 
                }
            }
        }

        /// <summary>
        /// Every new analysis starts as used, and executable items are additionally listed as
        /// used-executable; Dictionary.Add throws if the name, ignoring case, is already present.
        /// </summary>
        public void AddProp (PropertyAnalysis2 prop)
        {
            m_all.Add (prop.name, prop);
            m_used.Add (prop);
            if (prop.Item is ExecutableItem) {
                m_usedexecutable.Add (prop);
            }
        }

        public void AddProp (FormulaItem prop)
        {
            AddProp (new PropertyAnalysis2 (this, prop));
        }

        public IEnumerable<PropertyAnalysis2> Used
        {
            get { return this.m_used; }
        }

        public IEnumerable<PropertyAnalysis2> UsedExecutable {
            get { return m_usedexecutable; }
        }

        public Dictionary<string,PropertyAnalysis2> All {
            get { return m_all; }
        }

        public IEnumerable<PropertyAnalysis2> Unused {
            get { return m_unused; }
        }

        /// <summary>
        /// Returns null rather than throwing when the name is unknown.
        /// </summary>
        public PropertyAnalysis2 TryGet (string key)
        {
            PropertyAnalysis2 item;
            if (!m_all.TryGetValue (key, out item))
                return null;
            return item;
        }

        /// <summary>
        /// Positions without a matching property are skipped, and if a position occurs twice the
        /// later operation wins.
        /// </summary>
        public void SetExternalUse (IEnumerable<EffectedPosition> usage)
        {
            PropertyAnalysis2 v;
            foreach (EffectedPosition item in usage) {
                if (m_all.TryGetValue (item.position, out v)) {
                    v.ExternalUse = item.operation;
                }
            }
        }

        /// <summary>
        /// Moves the analysis from both used lists to the unused list without duplicating it there;
        /// it remains reachable through All and TryGet.
        /// </summary>
        public void Ignore (PropertyAnalysis2 pa)
        {
            m_used.Remove (pa);
            m_usedexecutable.Remove (pa);
            if (!m_unused.Contains (pa)) {
                m_unused.Add (pa);
            }
        }

        /// <summary>
        /// Called after pa.Item may have changed type, so used-executable membership is first
        /// brought back in line with whether the item is now executable.
        /// </summary>
        public void ReplaceItem (PropertyAnalysis2 pa)
        {
            if (pa.Item is ExecutableItem) {
                if (!m_usedexecutable.Contains(pa)) {
                    m_usedexecutable.Add(pa);
                }
            }
            else {
                m_usedexecutable.Remove(pa);
            }

            var v0 =pa.Item.templ;
            // The existing template is looked up before OverwriteValue, so its comment can be
            // carried over to the new template and it can be flagged as replaced; nothing is
            // copied when the name has no template.
            var v = temporary.GetSafeTemplate(pa.name);
            temporary.OverwriteValue (v0);
            if (v != null) {
                v0.SetAttribute<string> (AccessorAttributes.CommentAttribute, v.GetAttribute<string> (AccessorAttributes.CommentAttribute));
                v.SetAttribute<bool> (AccessorAttributes.ReplacedAttribute,true);
            }
        }

        /// <summary>
        /// Two separate passes make every PrepareMultiplication finish before the first
        /// PrepareCompilation runs.
        /// </summary>
        public void PrepareCompilation ()
        {
            foreach (var item in All.Values) {
                item.PrepareMultiplication ();
            }
            foreach (var item in All.Values) {
                item.PrepareCompilation ();
            }
        }

        /// <summary>
        /// Collects the transitive closure of names reachable through BaseFor, matched without
        /// case; an unknown key gives an empty set, and the key itself appears only if a cycle
        /// leads back to it.
        /// </summary>
        public IEnumerable<string> AllDependingFrom (string key)
        {
            var res = new HashSet<string>(StringComparer.InvariantCultureIgnoreCase);
            PropertyAnalysis2 v;
            if (All.TryGetValue(key, out v)) {
            AllDependingFrom (v, res);
            }
            return res;
        }

        void AllDependingFrom (PropertyAnalysis2 key, HashSet<string> list)
        {
            foreach (var item in key.Item.BaseFor) {
                // The visited check stops the recursion on cycles and keeps each name from being
                // expanded twice.
                if (!list.Contains (item.name)) {
                    list.Add (item.name);
                    AllDependingFrom (item, list);
                }
            }
        }

        /// <summary>
        /// Only non-writeable templates needed by some other entry get a rank; all others stay at 0
        /// and count as rank 0 when they are parents.
        /// </summary>
        public int ComputeRank()
        {
            var rankjobs = new List<PropertyAnalysis2>();
            foreach (var item in All.Values) {
                item.Rank = 0;
                if (item.Item.templ != null && !item.Item.templ.Writeable && item.NecessaryForSomebody)
                {
                    rankjobs.Add(item);
                }
            }

            bool found = true;
            int counter = 0;
            // Relaxation runs until a full pass changes nothing, but stops after at most 10
            // passes, so dependency chains longer than that may end with lower ranks.
            while (found && counter < 10) {
                found = false; counter++;
                foreach (var item in rankjobs) {
                    // Excludes dependencies whose usage bits, masked to Predecessor and Member,
                    // are exactly Predecessor; a dependency used both as predecessor and as member
                    // still counts.
                    var parents = item.Item.DependsFrom.Where (x => (x.Used & (UsedParts.Predecessor | UsedParts.Member)) != UsedParts.Predecessor);
                    int rank = 0;
                    if (parents.Any ()) {
                        // For example, with parents of rank 0 and 2 the item gets rank 3, and an
                        // item without qualifying parents gets rank 0.
                        rank = parents.Max (x => All [x.name].Rank) + 1;
                    }
                    if (rank != item.Rank) {
                        item.Rank = rank; found = true;
                    }
                }
            }
            return (rankjobs.Max(x=>x.Rank));
        }
    }

    public static class Vorjahr
    {
        /// <summary>
        /// Each used item whose name starts with the prefix "_pred_" is cast to PredecessorItem, so
        /// a differently typed item with that prefix throws; its FirstValue is read from the
        /// provider's template named by the rest of the name.
        /// </summary>
        public static int InitializeVorjahr(TemplateAnalysis2 ta, Authorities auth)
        {
            var provider = auth.Vorjahr;

            foreach (var item in ta.Used)
            {
                if (item.name.StartsWith("_pred_"))
                {
                    var templ = provider.Template.GetTemplate(item.name.Substring("_pred_".Length));
                    ((PredecessorItem)item.Item).FirstValue = templ.get_Value(provider);
                    continue;
                }
            }

            return 0;
        }
    }
}

namespace Evdavik.Algebra.Optimization.Terms
{
    /// <summary>
    /// Flattens a sum into signed summands, folds their constants, and rebuilds a two-argument
    /// tree.
    /// </summary>
    public class AddTerm : Term
    {
        /// <summary>
        /// determine whether arg is an addition and sort the arguments into a list of simple summands
        /// </summary>
        public void Add(FunctionTree arg, bool Negative)
        {
            if (arg.ex is FuncExOperator)
            {
                // Nested additions are recursed into with the same sign; for example a - (b + c)
                // as DoubleSub(a, Plus(b, c)) yields a positive, b negative, c negative.
                var funcname = (arg.ex as FuncExOperator).FunctionName;
                switch (funcname)
                {
                    case "DoubleAdd":
                    case "Plus":
                        foreach (var item in arg.arguments)
                        {
                            Add(item, Negative);
                        }
                        return;
                    case "Minus":
                        Add(arg.arguments[0], !Negative);
                        return;
                    case "DoubleSub":
                        Add(arg.arguments[0], Negative);
                        Add(arg.arguments[1], !Negative);
                        return;
                }
            }
            list.Add(new FunctionArgument(arg, Negative));
        }


        /// <summary>
        /// Removes constant symbols from the additive list, except for one
        /// </summary>
        internal void Shorten(MathAnnex comments)
        {

            // The base Term's SteadyConstant is used here as the number of leading list entries
            // that are constants after the sort below.
            double FinalConstant = 0;
            var Constants = SteadyConstant;

            //move constants to the beginning of the additive list
            list.Sort(new SortConstantsFirst());

            // For example, with x, 3 and a negated 5, the sort gives 3, -5, x, so FinalConstant is
            // 3 - 5 = -2; both constants are removed and a single positive -2 is inserted.
            if (Constants > 0)
            {
                //eliminate all constant parts, sum them into one constant
                if (Constants > 1)
                {
                    for (int i = 0; i < Constants; i++)
                    {
                        if (list[i].Negative)
                            FinalConstant -= list[i].SteadyConstant;
                        else
                            FinalConstant += list[i].SteadyConstant;
                    }
                    this.list.RemoveRange(0, Constants);

                    // A zero sum is left out unless nothing else remains, because the list must
                    // keep at least one entry.
                    if (FinalConstant != 0 || this.list.Count == 0)
                        this.list.Insert(0, new FunctionArgument(new ConstExOperator(FinalConstant), false));

                    comments.bModified = true;
                }
                else if (list[0].SteadyConstant == 0)
                {
                    // A single constant 0 is dropped only if another summand remains.
                    if (list.Count > 1)
                    {
                        this.list.RemoveAt(0);
                        comments.bModified = true;
                    }
                }
            }

        }

        internal FunctionArgument Join(FunctionArgument arg1, FunctionArgument arg2, MathAnnex comments)
        {
            FunctionTree newTree;

            // Two negative summands become Minus(a + b) with a positive flag, so the sign moves
            // into the tree.
            if (arg1.Negative == arg2.Negative)
            {// sum same signed addends
                newTree = new FunctionTree(new FuncExOperator(new Arity(ValueOperators.Methods(new string[] { "DoubleAdd" })[0])));
                newTree.arguments.Add(arg1.argument);
                newTree.arguments.Add(arg2.argument);
                if (!arg1.Negative)
                    return new FunctionArgument(newTree, false);
                else
                {
                    var negation = new FunctionTree(new FuncExOperator(new Arity(typeof(Operator).GetMethod("Minus", BindingFlags.NonPublic | BindingFlags.Static))));
                    negation.arguments.Add(newTree);
                    return new FunctionArgument(negation, false);
                }
            }
            //difference of different signed addends
            else
            {
                newTree = new FunctionTree(new FuncExOperator(new Arity(ValueOperators.Methods(new string[] { "DoubleSub" })[0])));
                if (arg1.argument.Equals(arg2.argument))
                {    //that'll give (for x<0) x-x=-x+x->0
                    comments.bModified = true;
                    comments.comments.Add("S014: Replacing x-x with 0");
                    return new FunctionArgument(new ConstExOperator(0.0), false);
                }
                else
                {
                    // The positive summand is placed first, so the result is DoubleSub(positive,
                    // negative) with a positive flag.
                    newTree.arguments.Add((arg1.Negative ? arg2 : arg1).argument);
                    newTree.arguments.Add((arg1.Negative ? arg1 : arg2).argument);
                    return new FunctionArgument(newTree, false);
                }
            }
        }

        /// <summary>
        /// Needs at least one summand; a single one is returned as is, or wrapped in Minus if
        /// negative.
        /// </summary>
        internal FunctionTree Rebuild(MathAnnex comments)
        {
            if (list.Count == 0)
                throw new InvalidOperationException();
            else if (list.Count == 2)
            { // there are two arguments anyway
                return Join(list[0], list[1], comments).argument;
            }
            else if (list.Count > 2)
            {
                // Negatives are sorted first so they are combined into one subtraction group
                // before the positive summands.
                list.Sort(new SortNegativeFirst());
                while (list.Count >= 2)
                {
                    // Each pass joins neighbouring pairs; for example a, b, c, d becomes ab, cd
                    // after the first pass and abcd after the second.
                    for (int i = 0; i < list.Count - 1; i++)
                    {
                        list[i] = Join(list[i], list[i + 1], comments);
                        list.RemoveAt(i + 1);
                    }
                }
            }
            if (list[0].Negative)
            {   // one last single negative element becomes -x
                var negation = new FunctionTree(new FuncExOperator(new Arity(typeof(Operator).GetMethod("Minus", BindingFlags.NonPublic | BindingFlags.Static))));
                negation.arguments.Add(list[0].argument);
                return negation;
            }
            return list[0].argument;
        }

    }

    [DebuggerDisplay("FunctionArgument Negative={Negative} argument={argument}")]
    public class FunctionArgument
    {
        /// <summary>
        /// SteadyConstant and state are only meaningful after Analyze has run; before that state
        /// stays undetermined (0).
        /// </summary>
        public FunctionTree argument;
        public readonly bool Negative;
        public double SteadyConstant;
        public VolatileState state { get; private set; }

        public FunctionArgument(FunctionTree ft, bool Negative)
        {
            argument = ft;
            this.Negative = Negative;
        }

        public FunctionArgument(ExOperator ex, bool Negative)
        {
            argument = new FunctionTree(ex);
            this.Negative = Negative;
        }

        /// <summary>
        /// Classifies the argument as constant, with its value written into SteadyConstant, as
        /// changeless, or as mercurial otherwise, checking in that order.
        /// </summary>
        public void Analyze()
        {
            if (PVTClass.IsConstant(argument.ex, out SteadyConstant))
            {
                state = VolatileState.steadyconstant;
                return;
            }
            if (PVTClass.IsChangeless(argument.ex))
            {
                state = VolatileState.changeless;
                return;
            }
            state = VolatileState.mercurial;
        }
    }

    [DebuggerDisplay("Tree {ex} Arguments:{arguments.Count}")]
    public class FunctionTree
    {
        public readonly ExOperator ex;
        public readonly List<FunctionTree> arguments;

        public FunctionTree(ExOperator ex)
        {
            if(ex == null)
            throw new ArgumentNullException("FunctionTree.ex");
            this.ex = ex;
            this.arguments = new List<FunctionTree>();
        }

        /// <summary>
        /// Construct Tree from Exe
        /// </summary>
        /// <param name="exe"></param>
        public FunctionTree(Executable exe)
        {
            this.arguments = new List<FunctionTree>();
            var operators = exe.Operators;

            var fStack = new Stack<FunctionTree>();

            FunctionTree ft = null;
            // Reads the postfix operator list, leaving out the last operator; the next-to-last one
            // becomes this root. For example, with a, b, p and a final q, where p pops two, a and
            // b are pushed as leaves and p becomes the root with arguments a, b.
            for (int i = 0; i < operators.Count - 1; i++)
            {
                var stackuse = operators[i].StackUse();

                if (i == operators.Count - 2)
                {
                    ft = this; ex = operators[i];
                }
                else
                {
                    ft = new FunctionTree(operators[i]);
                }

                for (int iArg = 0; iArg < stackuse.pop; iArg++)
                {
                    // Children are inserted at position 0 because they come off the stack in
                    // reverse order, which keeps them left to right.
                    ft.arguments.Insert(0, fStack.Pop());
                }

                if (stackuse.push > 0)
                {
                    fStack.Push(ft);
                }
            }
        }

        /// <summary>
        /// check whether two trees are the same
        /// </summary>
        public bool Equals(FunctionTree other)
        {
            // Compares children recursively before the operator, and two operators match when both
            // their text and their runtime type agree.
            if (this.arguments.Count != other.arguments.Count)
                return false;
            for (int i = 0; i < this.arguments.Count; i++)
            {
                if (!this.arguments[i].Equals(other.arguments[i]))
                    return false;
            }
            if (ex.ToString() != other.ex.ToString() || ex.GetType() != other.ex.GetType())
            {
                return false;
            }
            return true;
        }

        /// <summary>
        /// Appends the tree in postfix order, children before their operator.
        /// </summary>
        public void Compose(List<ExOperator> list)
        {
            foreach (var item in this.arguments)
            {
                item.Compose(list);
            }
            list.Add(this.ex);
        }
    }

    /// <summary>
    /// Flattens a product into factors and divisors, folds their constants, and rebuilds a
    /// two-argument tree.
    /// </summary>
    public class ProductTerm : Term
    {
        /// <summary>
        /// determine whether arg is a product and sort the arguments into a list of simple factors
        /// </summary>
        public void Add(FunctionTree arg, bool Negative)
        {
            if (arg.ex is FuncExOperator)
            {
                var funcname = (arg.ex as FuncExOperator).FunctionName;
                switch (funcname)
                {
                    case "DoubleMul":
                        foreach (var item in arg.arguments)
                        {
                            Add(item, Negative);
                        }
                        return;
                    case "DoubleDiv":
                        // The divisor of a DoubleDiv gets the opposite flag, so a negative flag
                        // here means the factor divides.
                        Add(arg.arguments[0], Negative);
                        Add(arg.arguments[1], !Negative);
                        return;
                }
            }
            list.Add(new FunctionArgument(arg, Negative));
        }


        /// <summary>
        /// Removes constant symbols from the multiplicative list, except for one
        /// </summary>
        internal void Shorten(MathAnnex comments)
        {

            double FinalConstant = 1;
            var Constants = SteadyConstant;

            // Nothing is folded unless there is a constant and at least one other entry in the
            // list.
            if (Constants > 0 && list.Count > 1)
            {
                //move constants to the beginning of the multiplicative list
                list.Sort(new SortConstantsFirst());

                //eliminate all constant parts, multiply them into one constant
                for (int i = 0; i < Constants; i++)
                {
                    if (list[i].Negative)
                        FinalConstant /= list[i].SteadyConstant;
                    else
                        FinalConstant *= list[i].SteadyConstant;
                }

                // A zero or non-finite product replaces the whole list with that constant, since
                // the other factors can no longer change it.
                if (FinalConstant == 0 || FinalConstant.IsNaNOrInfinity())
                {
                    list.Clear();
                    this.list.Insert(0, new FunctionArgument(new ConstExOperator(FinalConstant), false));
                    comments.bModified = true;
                }
                else if (Constants > 1 || FinalConstant == 1)
                {
                    this.list.RemoveRange(0, Constants);

                    if (FinalConstant != 1 || this.list.Count == 0)     // must be one child at least
                        this.list.Insert(0, new FunctionArgument(new ConstExOperator(FinalConstant), false));

                    comments.bModified = true;
                }

            }
        }


        public static FunctionArgument Join(FunctionArgument arg1, FunctionArgument arg2)
        {
            // Two divisors become one divisor of their product, so the shared flag is kept.
            if (arg1.Negative == arg2.Negative)
            {
                var newTree = new FunctionTree(new FuncExOperator(new Arity(ValueOperators.Methods(new string[] { "DoubleMul" })[0])));
                newTree.arguments.Add(arg1.argument);
                newTree.arguments.Add(arg2.argument);
                return new FunctionArgument(newTree, arg1.Negative);
            }
            else
            {
                // Mixed flags give DoubleDiv(factor, divisor) with a positive flag.
                var newTree = new FunctionTree(new FuncExOperator(new Arity(ValueOperators.Methods(new string[] { "DoubleDiv" })[0])));
                newTree.arguments.Add((arg1.Negative ? arg2 : arg1).argument);
                newTree.arguments.Add((arg1.Negative ? arg1 : arg2).argument);
                return new FunctionArgument(newTree, false);
            }
        }

        public FunctionTree Rebuild()
        {
            if (list.Count == 0)
                throw new InvalidOperationException();
            if (list.Count == 2)
            { // there are two arguments anyway
                list[0] = Join(list[0], list[1]);
                list.RemoveAt(1);
            }
            else if (list.Count > 2)
            {
                // Divisors are sorted first, so they are multiplied together before the factors;
                // for example, divisors a, b and factor c become DoubleDiv(c, a * b).
                list.Sort(new SortNegativeFirst());
                while (list.Count >= 2)
                {
                    for (int i = 0; i < list.Count - 1; i++)
                    {
                        list[i] = Join(list[i], list[i + 1]);
                        list.RemoveAt(i + 1);
                    }
                }
            }
            if (list[0].Negative)
            {   // one last single divisor becomes 1/x
                var negation = new FunctionTree(new FuncExOperator(new Arity(ValueOperators.Methods(new string[] { "DoubleDiv" })[0])));
                negation.arguments.Add(new FunctionTree(new ConstExOperator(1.0)));
                negation.arguments.Add(list[0].argument);
                return negation;
            }
            return list[0].argument;
        }
    }

    public class SortConstantsFirst : IComparer<FunctionArgument>
    {
        /// <summary>
        /// Orders by state from highest to lowest, so steadyconstant (6) comes before changeless
        /// (2) and mercurial (1), and within one state positive entries come before negative ones.
        /// </summary>
        public int Compare(FunctionArgument x, FunctionArgument y)
        {
            if (x.state != y.state)
                return
                (int)(y.state) - (int)(x.state);
            if (x.Negative != y.Negative)
            {
                if (x.Negative == false)
                    return -1;
                else
                    return 1;
            }
            return 0;
        }
    }

    public class SortNegativeFirst : IComparer<FunctionArgument>
    {
        /// <summary>
        /// Negative entries come before positive ones; List.Sort is not stable, so the order within
        /// each group may change.
        /// </summary>
        int IComparer<FunctionArgument>.Compare(FunctionArgument x, FunctionArgument y)
        {
            if (x.Negative != y.Negative)
            {
                if (x.Negative == false)
                    return 1;
                else
                    return -1;
            }
            return 0;
        }
    }

    public class SortAlphabetic : IComparer<FunctionArgument>
    {
        /// <summary>
        /// Compares the text of the root operators only, ignoring case and the children.
        /// </summary>
        int IComparer<FunctionArgument>.Compare(FunctionArgument x, FunctionArgument y)
        {
            return string.Compare( x.argument.ex.ToString(),  y.argument.ex.ToString(), true);
        }
    }
}
