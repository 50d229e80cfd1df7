/*
 * Collects the numeric results and boolean conditions that a simulation requests and turns them
 * into per-stage actions that push values into the drop vector. Initialize runs in phases:
 * GetCapabilities only stores the loop count, Claim gathers the positions the sources affect into
 * m_claims (merged later by Claim), and Final registers one observation per request in the drop
 * zone, resolves each value source and, in the last period, adds the 3D histogram post-simulation
 * results. CreateStagedAction then picks, per stage, condition counters and either a compiled
 * property-reader action, a generic per-source action or an aborted action. Each nested action
 * resolves its pushers in Initialize, drops targets without a pusher, and writes values in Action,
 * so Initialize must precede Action.
 */
using Evdavik.DropZone;
using Evdavik.DropZone.Results;
using System;
using System.Collections.Generic;
using System.Linq;
using Evdavik.Sim;

namespace Evdavik.Sim
{
  /// <summary>
  /// Adds up elapsed ticks per action name; both methods vanish from builds without the DEBUGTIME
  /// symbol, and Start must run first because Measure locks on the dictionary it creates.
  /// </summary>
  internal static class ActionTime
  {
    public delegate void ActionDelegate();

    public static Dictionary<string, long> m_actiontime;

    [System.Diagnostics.Conditional("DEBUGTIME")]
    public static void Start()
    {
      m_actiontime = new Dictionary<string, long>();
    }

    [System.Diagnostics.Conditional("DEBUGTIME")]
    public static void Measure(string name, ActionDelegate action)
    {
      // Ticks are 100-nanosecond units, so an action taking 2 ms adds 20000.
      long t = DateTime.Now.Ticks;
      action();
      t = DateTime.Now.Ticks - t;
      // Only one Thread at a time!
      lock (m_actiontime)
      {
        long oldTime;
        // Repeated measurements under one name accumulate: 300 ticks and then 200 ticks leave 500
        // stored.
        if (m_actiontime.TryGetValue(name, out oldTime))
        {
          m_actiontime[name] = oldTime + t;
        }
        else
        {
          m_actiontime[name] = t;
        }
      }
    }
  }
  /// <summary>
  /// Pairs a value source with the result name its values go to; both fields are fixed at
  /// construction.
  /// </summary>
  internal struct SimpleSourceAndTarget<T> : IResultSourceAndTarget<T>
  {
    readonly IValueSource<T> m_source;
    readonly IResultName m_target;
    public SimpleSourceAndTarget(IResultName target, IValueSource<T> source)
    {
      m_target = target;
      m_source = source;
    }
    public IValueSource<T> Source
    {
      get { return m_source; }
    }
    public IResultName Target
    {
      get { return m_target; }
    }
  }

  /// <summary>
  /// Hilfsklasse, die die angeforderten Ergebnisse sammelt und als ResultDefinitions einstellt.
  /// Rank=800 (Ziel: Gesamtergebnis == Summe aller anderen Ergebnisse)
  /// </summary>
  public class AllResultsUncompiled : Effect
  {
    /// <summary>
    /// Signature of the per-loop delegate that CommonResultsRegularAction builds in Initialize.
    /// </summary>
    public delegate void ActionDelegate(ActionParameter param);

    /// <summary>
    /// One pair per ResultRequest, filled in the Final phase and read by CreateStagedAction.
    /// </summary>
    List<IResultSourceAndTarget<double>> targets = new List<IResultSourceAndTarget<double>>();
    /// <summary>
    /// One pair per ConditionRequest, filled alongside the numeric targets.
    /// </summary>
    List<IResultSourceAndTarget<bool>> ctargets = new List<IResultSourceAndTarget<bool>>();

    /// <summary>
    /// Positions gathered during the Claim phase of Initialize; Claim merges them into the caller's
    /// set.
    /// </summary>
    protected Properties.EffectedPositions m_claims;

    public AllResultsUncompiled(ICompetence competence)
    {
      Name = "AllResults";
      Rank = 800;
      // Claim geht vor Initialize !!
      m_claims = new Evdavik.Properties.EffectedPositions();
      this.competence = competence;
    }

    protected Evdavik.DropZone.DropZone m_dropzone;
    protected int loops;
    /// <summary>
    /// Dispatches on ini.action; the same instance sees GetCapabilities, Claim and Final as
    /// separate calls.
    /// </summary>
    public override void Initialize(Initializer ini)
    {
      if (ini.action == Effect.IniAction.GetCapabilities)
      {// no DropZone, no SimTemplate, but loops
        loops = ini.Loops;
      }
      else
      {
        // Claim (jede Alternative einzeln, da WaitingOn darin verwendet wird und WaitingOn evtl. ungesetzte Daten hinterlässt)
        if (ini.action == Effect.IniAction.Claim)
        {
          // The field is protected, so it is recreated here if it was set to null.
          if (m_claims == null)
          {
            m_claims = new Evdavik.Properties.EffectedPositions();
          }
          foreach (var r in ini.results.Requests)
          {
            // A request with its own source lets that source claim its positions; a bare request
            // claims its own name with op.set.
            if (r.Source != null)
            {
              r.Source.Claim(m_claims);
            }
            else
            {
              m_claims.Add(r.Name, Properties.op.set);
            }
          }
          foreach (ConditionRequest cr in ini.conditions.Requests)
          {
            // Each condition's source adds the positions it depends on.
            cr.Source.Claim(m_claims);
          }
        }
        else
          // final
          if (ini.action == Effect.IniAction.Final)
          {
            // Final may run only once per instance: a second Final, for another alternative or
            // year, finds m_dropzone set and throws.
            if (m_dropzone != null)
            {
              throw new InvalidOperationException("Effect AllResults cannot be shared among alternative or years");
            }
            m_dropzone = ini.DropZone;
            foreach (ResultRequest rref in ini.results.Requests)
            {
              // Adds the Verteilung flag to the requested field before its observation is
              // registered.
              rref.Field.Results |= ResultType.Verteilung;
              ResultTechnique rt = new ResultTechnique(rref.Name, rref.Field, new Competence(ini.period, ini.alt));
              ini.DropZone.AddObservation(rt);
              // Looking for source
              IValueSource<double> source = rref.Source;
              // Without an explicit source, a property member template of that name in the
              // SimTemplate yields a PropertyMemberSource; any other name falls back to a
              // PropertyValueSource looked up by name.
              if (rref.Source == null)
              {
                Properties.PropertyMemberTemplate t = ini.SimTemplate.GetTemplate(rref.Name) as Properties.PropertyMemberTemplate;
                if (t != null)
                {
                  // Anforderung in SimPeriod liegt.
                  source = new PropertyMemberSource(t);
                }
                else
                {
                  // Anforderung in SimRun liegt.
                  source = new PropertyValueSource(rref.Name);
                }
              }
              // The target is the result name of the technique just registered, so pushed values
              // land in that observation.
              targets.Add(new SimpleSourceAndTarget<double>(rt.ResultName, source));
            }
            // content per PotentialResultRequest, target per competence
            if (ini.period + 1 == ini.MaxPeriods)
            {
              foreach (ResultRequest rref in ini.results.Requests.Where(x => x.Field.MitVerteilung))
              {
                m_dropzone.AddPostSimulationResult(new Aggr.Hist3DResult(new ResultName(rref.Name, ini.period, ini.alt), ini.DropZone, rref.Field.Results.HasFlag(ResultType.ValNZ)));
              }
            }

            // Conditions
            foreach (ConditionRequest cr in ini.conditions.Requests)
            {
              ConditionTechnique cp = new ConditionTechnique(cr.Name, cr, new Competence(ini.period, ini.alt));
              ini.DropZone.AddObservation(cp);
              // A condition without its own source falls back to a BoolCondition named after the
              // request.
              ctargets.Add(new SimpleSourceAndTarget<bool>(cp.ResultName, (cr.Source ?? (IValueSource<bool>)new BoolCondition(cr.Name))));
            }
          }
      }
    }

    public override void Claim(Properties.EffectedPositions ep)
    {
      // The base claims come first, then the positions collected during Initialize are added.
      base.Claim(ep);
      if (m_claims != null)
      {
        ep.UnionWith(m_claims);
      }
    }

    /// <summary>
    /// Builds at most one condition action and one result action for the given stage and returns
    /// null, the single action, or a sequence of both.
    /// </summary>
    public override IAction CreateStagedAction(ActionCreateParam param)
    {
      List<IAction> baction = new List<IAction>();
      if (ctargets.Count > 0)
      {
        if (param.stage == StageID.regular)
        {
          // Each pair is rebuilt around Clone() of its source instead of reusing the stored
          // source.
          baction.Add(new ConditionCountRegular(ctargets.Select(x => (IResultSourceAndTarget<bool>)new SimpleSourceAndTarget<bool>(x.Target, x.Source.Clone())), param.CreateCompetence()));
        }
        // Aborted and bankrupt stages both record conditions as aborted, using only the target
        // names.
        if (param.stage == StageID.aborted || param.stage == StageID.bankrupt)
        {
          baction.Add(new ConditionCountAborted(ctargets.Select(x => x.Target), param.CreateCompetence()));
        }
      }
      if (targets.Count > 0)
      {
        // Every stage except aborted, including bankrupt, pushes regular values; for bankrupt,
        // conditions count as aborted while numeric results are still pushed.
        if (param.stage != StageID.aborted)
        {
          // When every source is a PropertyMemberSource, the action type is closed over the
          // ReflectedObject of the first source, and Activator passes targets and competence to
          // its constructor.
          if (targets.All(x => x.Source is PropertyMemberSource))
          {
            IAction action = (IAction)Activator.CreateInstance(typeof(NonCommonResultsRegularPropertySourceAction<>).
              MakeGenericType((targets.First().Source as PropertyMemberSource).ReflectedObject),
              targets, param.CreateCompetence());
            baction.Add(action);
          }
          else
          {
            baction.Add(new NonCommonResultsRegularAction(targets, param.CreateCompetence()));
          }
        }
        else
        {
          baction.Add(new NonCommonAbortedAction(targets.Select(x => x.Target), param.CreateCompetence()));
        }
      }
      // A regular stage with both conditions and targets yields two actions, so case default wraps
      // them in an ActionSequence.
      switch (baction.Count)
      {
        case 0:
          return null;
        case 1:
          return baction[0];
        default:
          return new ActionSequence(baction);
      }
    }

    /// <summary>
    /// Writes a heading, then lists the drop zone's post-simulation results, one per line,
    /// indented.
    /// </summary>
    public override void Dump(System.CodeDom.Compiler.IndentedTextWriter writer)
    {
      writer.WriteLine("Angeforderte Ergebnisse:");
      writer.Indent += 1;
      writer.Indent -= 1;
      // Nothing is listed if Final never ran, because m_dropzone is still null then.
      if (m_dropzone != null && m_dropzone.PostSimulationResults.Count > 0)
      {
        writer.WriteLine("Angeforderte Ergebnisse, die Konstant sind oder aus externen Quellen stammen (werden nicht berechnet)");
        writer.Indent++;
        for (int i = 0; i < m_dropzone.PostSimulationResults.Count; i++)
        {
          writer.WriteLine(m_dropzone.PostSimulationResults[i].ToString());
        }
        writer.Indent--;
      }
    }

    /// <summary>
    /// Marks every resolved target as aborted; targets the drop vector has no pusher for are
    /// skipped.
    /// </summary>
    public class NonCommonAbortedAction : IAction
    {
      readonly IResultName[] m_targets;
      readonly Competence m_competence;
      public NonCommonAbortedAction(IEnumerable<IResultName> targets, Competence competence)
      {
        m_targets = targets.ToArray();
        m_competence = competence;
      }
      ICompetence IAction.Competence
      {
        get { return m_competence; }
      }
      void IAction.Action(ActionParameter param)
      {
        // Relies on Initialize having filled m_pusher.
        for (int j = 0; j < m_pusher.Length; j++)
        {
          m_pusher[j].SetAborted();
        }
      }
      DropVector.Pusher<double>[] m_pusher;
      void IAction.Initialize(ActionParameter param)
      {
        m_pusher =
          m_targets.Select(S => param.DropVector[S]).Where(P => P != null).ToArray();
      }
    }

    /// <summary>
    /// Non-generic base so callers can invoke SetRegular without knowing the value type.
    /// </summary>
    abstract class _RSP
    {
      public abstract void SetRegular(ActionParameter param);
    }

    /// <summary>
    /// Binds one source to its pusher; the debugger shows the target name.
    /// </summary>
    [System.Diagnostics.DebuggerDisplay("{DebugString()}")]
    class RSP<T> : _RSP
    {
      public readonly IValueSource<T> source;
      public readonly DropVector.Pusher<T> pusher;
      public readonly IResultName target;
      public RSP(IResultSourceAndTarget<T> result, DropVector.Pusher<T> pusher)
      {
        source = result.Source;
        target = result.Target;
        this.pusher = pusher;
      }
      public override void SetRegular(ActionParameter param)
      {
        // Reads the current value from the source and hands it to the pusher as a regular value.
        pusher.SetRegular(source.GetValue(param));
      }
      public string DebugString()
      {
        return target.ToString();
      }
    }
    /// <summary>
    /// Generic path for mixed source types: each value is read through its source and pushed one at
    /// a time.
    /// </summary>
    internal class NonCommonResultsRegularAction : IAction
    {
      readonly IResultSourceAndTarget<double>[] m_vector;
      readonly ICompetence m_competence;
      public NonCommonResultsRegularAction(IEnumerable<IResultSourceAndTarget<double>> results, ICompetence competence)
      {
        if (results == null)
        {
          throw new ArgumentNullException("results");
        }
        m_competence = competence;
        m_vector = results.ToArray();
      }
      ICompetence IAction.Competence
      {
        get { return m_competence; }
      }
      void IAction.Action(ActionParameter param)
      {
        for (int j = 0; j < m_rsp.Length; j++)
        {
          m_rsp[j].SetRegular(param);
        }
      }
      RSP<double>[] m_rsp;
      void IAction.Initialize(ActionParameter param)
      {
        List<RSP<double>> _rsp = new List<RSP<double>>();
        for (int j = 0; j < m_vector.Length; j++)
        {
          // Every source is initialized, even one whose target turns out to have no pusher.
          m_vector[j].Source.Initialize(param);
          DropVector.Pusher<double> pusher = param.DropVector[m_vector[j].Target];
          // Targets with no pusher in this drop vector are left out of m_rsp.
          if (pusher != null)
          {
            _rsp.Add(new RSP<double>(m_vector[j], pusher));
          }
        }
        m_rsp = _rsp.ToArray();
      }
    }

    /// <summary>
    /// Fast path that reads all values straight from the period object through a compiled delegate.
    /// </summary>
    internal class NonCommonResultsRegularPropertySourceAction<TSnapshot> : IAction where TSnapshot : Evdavik.Properties.PropertyProvider
    {
      readonly IResultSourceAndTarget<double>[] m_vector;
      readonly ICompetence m_competence;


      public NonCommonResultsRegularPropertySourceAction(IEnumerable<IResultSourceAndTarget<double>> results, ICompetence competence)
      {
        if (results == null)
        {
          throw new ArgumentNullException("results");
        }
        // The constructor accepts only PropertyValueSource entries and otherwise throws
        // InvalidOperationException.
        if (!results.All(x => x.Source is PropertyValueSource))
        {
          throw new InvalidOperationException();
        }
        m_competence = competence;
        m_vector = results.ToArray();
      }

      /// <summary>
      /// Builds and compiles (source, target) =&gt; { target[0] = source.M0; target[1] = source.M1;
      /// … }, where each member is found by the item's Name; Single throws if no member or more
      /// than one member has that name.
      /// </summary>
      protected void Reader1Method(System.Collections.Generic.IList<IValueSource<double>> source)
      {
        System.Linq.Expressions.ParameterExpression variable_object = System.Linq.Expressions.Expression.Parameter(typeof(TSnapshot), "source");
        System.Linq.Expressions.ParameterExpression variable_array = System.Linq.Expressions.Expression.Parameter(typeof(double[]), "target");
        List<System.Linq.Expressions.Expression> array = new List<System.Linq.Expressions.Expression>();
        for (int i = 0; i < source.Count; i++)
        {
          IValueSource<double> item = source[i];
          array.Add(System.Linq.Expressions.Expression.Assign(
            System.Linq.Expressions.Expression.ArrayAccess(variable_array, System.Linq.Expressions.Expression.Constant(i)),
            System.Linq.Expressions.Expression.MakeMemberAccess(variable_object, typeof(TSnapshot).GetMember(item.Name).Single())
            ));
        }
        System.Linq.Expressions.Expression<Action<TSnapshot, double[]>> lambda_expr =
          System.Linq.Expressions.Expression.Lambda<Action<TSnapshot, double[]>>(
            System.Linq.Expressions.Expression.Block(array),
            variable_object,
            variable_array);
        m_reader1 = lambda_expr.Compile();
      }

      /// <summary>
      /// Builds and compiles (source, target) =&gt; { target[0].SetRegular(source.M0); … }, so one
      /// delegate call pushes every value; index i must match the order of Pusher.
      /// </summary>
      protected void Reader2Method(System.Collections.Generic.IList<IValueSource<double>> source)
      {
        System.Linq.Expressions.ParameterExpression variable_object = System.Linq.Expressions.Expression.Parameter(typeof(TSnapshot), "source");
        System.Linq.Expressions.ParameterExpression variable_array = System.Linq.Expressions.Expression.Parameter(typeof(DropVector.Pusher<double>[]), "target");
        List<System.Linq.Expressions.Expression> array = new List<System.Linq.Expressions.Expression>();
        for (int i = 0; i < source.Count; i++)
        {
          IValueSource<double> item = source[i];
          array.Add(System.Linq.Expressions.Expression.Call(
            System.Linq.Expressions.Expression.ArrayAccess(variable_array, System.Linq.Expressions.Expression.Constant(i)),
            MethodSetRegular,
            System.Linq.Expressions.Expression.MakeMemberAccess(variable_object, typeof(TSnapshot).GetMember(item.Name).Single())
            ));
        }
        System.Linq.Expressions.Expression<Action<TSnapshot, DropVector.Pusher<double>[]>> lambda_expr =
          System.Linq.Expressions.Expression.Lambda<Action<TSnapshot, DropVector.Pusher<double>[]>>(
            System.Linq.Expressions.Expression.Block(array),
            variable_object,
            variable_array);
        m_reader2 = lambda_expr.Compile();
      }
      /// <summary>
      /// Looked up once per closed generic type and reused for every compiled reader.
      /// </summary>
      static System.Reflection.MethodInfo MethodSetRegular = typeof(DropVector.Pusher<double>).GetMethod("SetRegular");

      Action<TSnapshot, double[]> m_reader1;
      Action<TSnapshot, DropVector.Pusher<double>[]> m_reader2;
      public DropVector.Pusher<double>[] Pusher;

      ICompetence IAction.Competence
      {
        get { return m_competence; }
      }
      void IAction.Action(ActionParameter param)
      {
        // The current sim period is cast to TSnapshot, which throws InvalidCastException if it is
        // of another type.
        m_reader2((TSnapshot)param.simperiod, Pusher);
      }

      void IAction.Initialize(ActionParameter param)
      {
        List<IValueSource<double>> vector = new List<IValueSource<double>>();
        List<DropVector.Pusher<double>> pusher = new List<DropVector.Pusher<double>>();
        // vector and Pusher are filled together so index i in the compiled code means the same
        // entry in both: with three results and no pusher for the middle one, both hold two
        // entries at indices 0 and 1.
        for (int i = 0; i < m_vector.Length; i++)
        {
          DropVector.Pusher<double> p = param.DropVector[m_vector[i].Target];
          if (p != null)
          {
            vector.Add(m_vector[i].Source);
            pusher.Add(p);
          }
        }
        Pusher = pusher.ToArray();
        Reader1Method(vector);
        Reader2Method(vector);
      }
    }

    /// <summary>
    /// Hilfssklasse, falls alle Sources vom Typ WaitingOn sind.
    /// Dann kann der Zugriff auf die Pusher vorberechnet werden.
    /// </summary>
    public class CommonResultsRegularAction : IAction
    {
      readonly ICompetence m_competence;
      readonly ResultTechnique[] m_techniques;
      readonly ConditionTechnique[] m_conditions;
      public CommonResultsRegularAction(IEnumerable<ResultTechnique> sources, ICompetence competence, ConditionTechnique[] conditions)
      {
        if (sources == null)
        {
          throw new ArgumentNullException("sources");
        }
        m_competence = competence;
        m_techniques = sources.ToArray();
        m_conditions = conditions;
      }
      ICompetence IAction.Competence
      {
        get { return m_competence; }
      }
      /// <summary>
      /// Null until Initialize runs, so Action must not be called before it.
      /// </summary>
      ActionDelegate m_action;
      void IAction.Action(ActionParameter param)
      {
        m_action(param);  // jeweils eine Loop!
      }

      /// <summary>
      /// Precomputes the pushers of all techniques whose target the drop vector holds.
      /// </summary>
      void IAction.Initialize(ActionParameter param)
      {
        var rsp = new List<RSP<double>>();
        foreach (IResultSourceAndTarget<double> t in m_techniques)
        {
          // Sources are initialized even when their target gets no pusher.
          t.Source.Initialize(param);
          var pusher = param.DropVector[t.Target];
          if (pusher != null) rsp.Add(new RSP<double>(t, pusher));
        }
        var all = rsp.ToArray();
        // The closure captures the resolved array; each call pushes every pair once, for one loop.
        m_action = p => { for (int j = 0; j < all.Length; j++) all[j].SetRegular(p); };
      }

      IEnumerable<ResultComputation> Computations
      {
        get
        {
          // Result computations come first, then condition computations.
          return m_techniques.Select(x => x.Computation).Concat(m_conditions.Select(x => x.Computation));
        }
      }
    }
  }
}
