/*
 * Forms the base of the process model: each process owns a parameter collection and a formula, and
 * derived classes supply the interface, the formula and the Initialize step. Setup runs through
 * InitializeRandom, which registers the deepest negative period and validates parameters. It
 * continues with InitializeSample, which copies yearly double values into a dispensation. Four
 * static lists serve as process registries searched by case-insensitive ID. Each list is created
 * on first registration and refuses missing or repeated IDs. RFZProcess adds the abstract
 * DrawSampleX that ProcessSample calls to draw.
 */
using System;
using System.Collections.Generic;
using System.Linq;

using Evdavik.Algebra;
using static Evdavik.Central;
using Evdavik.Destiny;
using Evdavik.Distribution;
// using Evdavik.Summary;

namespace Evdavik.TimeSeries
{
	public abstract class RFZProcess : RFProcess
	{
		public abstract void DrawSampleX(RFProcessArg arg, Destiny.IDispensation sample);
	}
	public abstract class RFProcess
	{
		RFFormula m_formula;

		readonly RFParameterCollection m_parameter;

		#region Stockage des processus déjà instanciés
		/// <summary>
		/// The registries are static, so every process shares them; until a list's first
		/// registration, its lookups return null and its accessor returns null, not an empty
		/// sequence.
		/// </summary>
		static List<RFProcess> m_others;
		static List<RFProcess> m_instances;
		static List<RFProcess> m_Epsinstances;
		static List<RFProcess> m_Xinstances;
		#endregion

		public string label { get; set; }

		public RFFormula Formula
		{
			get { return m_formula; }
		}

		public string ID { get; protected set; }

		public abstract TargetInterface Interface { get; }
		public abstract void Initialize();
		public abstract void CreateFormula(FormulaCoder fc);

		/// <summary>
		/// Initialize runs after the collection and formula exist, so an override can add
		/// parameters, but it runs before the derived constructor body.
		/// </summary>
		protected RFProcess()
        {
			m_parameter = new RFParameterCollection();
			m_formula = new RFFormula();
			Initialize();
        }

		public RFParameterCollection Parameters
		{
			get { return m_parameter; }
		}

		public virtual IEnumerable<Dependency> DependsFrom(RFProcessArg arg)
		{
			// By default the iterator yields an empty sequence.
			yield break;
		}

        public override string ToString()
		{
			// ID is used only when label is null; an empty label is returned as is.
			return label ?? ID;
		}
        public virtual void SetFocus(string param, bool focused)
        {
            if (focused) Formula.HighlightElement(param, RFFormula.HighlightMode.Focus);
            else  Formula.HighlightElement(param, RFFormula.HighlightMode.None);
        }

        public void Validate(RFParameterSet param) 
        {
			foreach(var parameter in Parameters)
			{
				param.Validate(parameter);
			}
		}

		public virtual void InitializeRandom(RFProcessArg arg, IRandomInitializer ri ) 
		{
			// With StartPeriods 0, -1 and -2 this registers max(0, 1, 2) = 2; Max throws
			// InvalidOperationException when there are no parameters.
			ri.RegisterNegPeriod( Parameters.Select(x=> -x.StartPeriod).Max());
			foreach(var parameter in Parameters)
			{
				arg.param.Validate(parameter);
			}
		}

		public virtual void InitializeSample(RFProcessArg arg, Destiny.IDispensation sample)
		{
			ParamToSample( arg, sample);
		}

		/// <summary>
		/// Each parameter's failure is caught and shown as a console warning, so the rest are still
		/// copied.
		/// </summary>
		protected void ParamToSample(RFProcessArg arg, Destiny.IDispensation sample)
		{
			foreach(RFParameter parameter in m_parameter )
			{
				try
				{
					InitializeParameter( arg, sample, parameter);
				}
				catch(Exception ex)
				{
					Services._CentralServices.Console(Central.Instance).Prompt(
						string.Format("Initialization problem on {0}\r{1}",parameter.name, ex.Message)
						, ConsoleCategory.Warning
						);
				}
			}
		}

		protected virtual void InitializeParameter(RFProcessArg arg, Destiny.IDispensation sample, RFParameter p)
		{
			// Only yearly double parameters editable in at least one direction are copied here;
			// any others are left to overrides.
			if (p.periodicity==ParamPeriodicity.Yearly && p.paramtype== ParamType.Double 
				&& p.EditablePeriods != editable.none)
			{
				Int<Destiny.Dispenser> privateIndex = arg.RandomIndex[RFProcessArg.InternalParameterName(p.name)];
				Int<Destiny.Dispenser> testIndex = arg.RandomIndex[p.name];
				// The internal-name index must already be valid, since positive periods are
				// written only there.
				if (!privateIndex.IsValid) throw new InvalidOperationException();
				if (p.EditablePeriods.HasFlag(editable.negative))
				{
					// Example: StartPeriod -2 fills t = -2 and t = -1; a StartPeriod of 0 or more
					// fills nothing.
					for(int t=p.StartPeriod;t<0;t+= 1)
						sample[t, privateIndex] = (double)arg.param[p.name, t, ParamType.Double];
					// The plain-name index gets the same pre-start values only when it differs, so
					// the same slot is not written twice.
					if (testIndex != privateIndex)
					{
						for(int t=p.StartPeriod;t<0;t+= 1)
							sample[t, testIndex] = (double)arg.param[p.name, t, ParamType.Double];
					}
				}
				if (p.EditablePeriods.HasFlag(editable.positive))
				{
					// Positive periods run from t = 0 to PosPeriods - 1.
					for(int t=0;t<sample.PosPeriods;t+= 1)
						sample[t, privateIndex] = (double)arg.param[p.name, t, ParamType.Double];
				}
			}
		}

        public virtual ProcessLocalParam PrivateAllocation(RFProcessArg arg, Destiny.IDispensation disp)
        {
            // Null means no private allocation, and ProcessSample then falls back to DrawSampleX.
            return null;
        }

		#region Collection de Process 
		#region RegisterOtherProcess
		/// <summary>
		/// The four Register methods share the same steps: create the list on first use, reject a
		/// null or empty ID, reject an ID already in that list, then append.
		/// </summary>
		public static void RegisterOther(RFProcess process)
		{
			if (m_others == null) m_others = new List<RFProcess>();
			if (string.IsNullOrEmpty(process.ID))
				throw new InvalidOperationException(string.Format("Process {0} has no ID", process.GetType().ToString()));
			// Duplicates are checked only within the same list, so one ID may sit in several
			// lists.
			if (GetOtherProcess(process.ID) != null)
				throw new InvalidOperationException(string.Format("ProcessID {0} already in collection", process.ID));
			m_others.Add(process);
		}
		#endregion

		#region RegisterPRocess
		public static void Register(RFProcess process)
		{
			if (m_instances == null) m_instances = new List<RFProcess>();
			if (string.IsNullOrEmpty(process.ID))
				throw new InvalidOperationException(string.Format("Process {0} has no ID", process.GetType().ToString()));
			if (GetProcess(process.ID) != null)
				throw new InvalidOperationException(string.Format("ProcessID {0} already in collection", process.ID));
			m_instances.Add(process);
		}
		#endregion

		#region RegisterEpsPRocess

		public static void RegisterEps(RFProcess process)
		{
			if (m_Epsinstances == null) m_Epsinstances = new List<RFProcess>();
			if (string.IsNullOrEmpty(process.ID))
				throw new InvalidOperationException(string.Format("Process {0} has no ID", process.GetType().ToString()));
			if (GetEpsProcess(process.ID) != null)
				throw new InvalidOperationException(string.Format("ProcessID {0} already in collection", process.ID));
			m_Epsinstances.Add(process);
		}
		#endregion

		#region RegisterXPRocess
		public static void RegisterX(RFProcess process)
		{
			if (m_Xinstances == null) m_Xinstances = new List<RFProcess>();
			if (string.IsNullOrEmpty(process.ID))
				throw new InvalidOperationException(string.Format("Process {0} has no ID", process.GetType().ToString()));
			if (GetXProcess(process.ID) != null)
				throw new InvalidOperationException(string.Format("ProcessID {0} already in collection", process.ID));
			m_Xinstances.Add(process);
		}
		#endregion

		#region GetProcesses
		public static RFProcess GetProcess(string id)
		{
			// The match ignores case and returns the first hit, or null.
			return (m_instances == null) ? null : m_instances.FirstOrDefault(proc => string.Equals(proc.ID, id, StringComparison.OrdinalIgnoreCase));
		}

		public static RFProcess GetEpsProcess(string id)
		{
			return (m_Epsinstances == null) ? null : m_Epsinstances.FirstOrDefault(proc => string.Equals(proc.ID, id, StringComparison.OrdinalIgnoreCase));
		}

		public static RFProcess GetXProcess(string id)
		{
			return (m_Xinstances == null) ? null : m_Xinstances.FirstOrDefault(proc => string.Equals(proc.ID, id, StringComparison.OrdinalIgnoreCase));
		}

		public static RFProcess GetOtherProcess(string id)
		{
			return (m_others == null) ? null : m_others.FirstOrDefault(proc => string.Equals(proc.ID, id, StringComparison.OrdinalIgnoreCase));
		}

		/// <summary>
		/// The search order is main, Eps, X, then other, so an ID held in several lists resolves to
		/// the earliest.
		/// </summary>
		public static RFProcess GetAnyProcess(string id)
		{
			var retval = GetProcess(id);
			if (retval != null) return retval;
			retval = GetEpsProcess(id);
			if (retval != null) return retval;
			retval = GetXProcess(id);
			if (retval != null) return retval;
			return GetOtherProcess(id);
		}
		#endregion
		#region Accessors
		public static IEnumerable<RFProcess> GetProcesses()
		{
			// The live list is returned, so later registrations show through it.
			return m_instances;
		}
		public static IEnumerable<RFProcess> GetOtherProcesses()
		{
			return m_others;
		}

		public static IEnumerable<RFProcess> GetEpsProcesses()
		{
			return m_Epsinstances;
		}

		public static IEnumerable<RFProcess> GetXProcesses()
		{
			return m_Xinstances;
		}
		#endregion
		#endregion

		#region Methodes d'initialisation des parametres
		public void InitializeConstantParam(string key, double param, RFProcessArg arg, IRandomInitializer ri)
		{
			// The constant is drawn per loop, and its index is stored under key for later lookups
			// in arg.RandomIndex.
			arg.RandomIndex[key]=ri.Register(key, new Destiny.Constant(param), Destiny.Destiny.Drawing.PerLoop, null);
		}
		public void InitializeCabinetParam(string key, RFProcessArg arg, IRandomInitializer ri)
		{
			// The explicit cast throws InvalidCastException when the value under key is not a
			// Cabinet.
			Distribution.Cabinet c= (Distribution.Cabinet)arg.param[key,  ParamType.Cabinet];
			arg.RandomIndex[key]=ri.Register(key, c.CreateAllocator(), Destiny.Destiny.Drawing.PerLoop, null);
		}
		#endregion

	}
}
