using Evdavik.DropZone;
using Evdavik.Compiler;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;

namespace Evdavik.Sim
{
	/// <summary>
	/// A result to compute by simulation newly, generated to optimize computations
	/// </summary>
	[DebuggerDisplay("ResultTechnique {name}")]
	public class ResultTechnique : IResultDefinition<double>, IResultSourceAndTarget<double>
	{
		/// <summary>
		/// name of the result key or null
		/// </summary>
		public readonly string name;

		/// <summary>
		/// how to compute, detailed outgoing edges in the dependcy graph, node is this
		/// </summary>
		public ResultComputation Computation { get; set; }

		/// <summary>
		/// field to analyse
		/// </summary>
		public ResultField Field { get; }


		/// <summary>
		/// self description to compute and where to target in the result vector including averages
		/// </summary>
		IResultField<double> IResultDefinition<double>.Field => Field;


		/// <summary>
		/// source of the value
		/// </summary>
		public readonly IValueSource<double> Source;

		/// <summary>
		/// by request of a user
		/// </summary>
		public readonly Properties.PropertyValueTemplate MemberRequested; // user named member to call, member could be alias of dummy parameter-member with value, or mix of both.
        
		/// <summary>
		/// target of the call dereferenced from the corresponding dummy parameter of the user member
		/// </summary>
		public readonly Properties.PropertyValueTemplate MemberToCall; // is direct member, either user-named or target name of alias

		/// <summary>
		/// Competence of the result computation
		/// </summary>
		public Competence Competence { get; }

		/// <summary>
		/// final name of the target
		/// </summary>
		public IResultName ResultName => (IResultName)Field.ResultName ??
			new ResultName(name, Competence.Period, Competence.Alternative);

		/// <summary>
		/// source of the value
		/// </summary>
		IValueSource<double> IResultSourceAndTarget<double>.Source => Source;

		/// <summary>
		/// target of the value in the result vector
		/// </summary>
		IResultName IResultSourceAndTarget<double>.Target => ResultName;

		/// <summary>
		/// constant value to compute 
		/// </summary>
		public double Constant { get; } // constant value can be precalculated

		/// <summary>
		/// Constructor
		/// </summary>
		/// <param name="name">generic name of the result (key)</param>
		/// <param name="field">Field passed as is</param>
		/// <param name="competence">competence passed as is</param>
		public ResultTechnique(string name, ResultField field, Competence competence)
		{
			this.name = name;
			Competence = competence;
			Field = field;
			// Reading ResultName here has no effect. It may be null, and ResultName then falls
			// back to name, period and alternative.
			var _ = Field.ResultName; // can be null here
		}

        /// <summary>
        /// Constructor, completes the description by binding to external result
        /// </summary>
        /// <param name="request">requested result</param>
        /// <param name="competence">competence for computing</param>
        /// <param name="template">the template</param>
        /// <param name="isDestiny">result value coming from destiny, not from components</param>
        public ResultTechnique(ResultRequest request, Competence competence, Properties.IReadonlyTemplate template, bool isDestiny)
		{
			name = request.Name;
			Competence = competence;
            // An explicit source on the request takes priority over template members and the
            // destiny.
            if (request.Source != null) // source is directly sepcified
            {
                Computation |= ResultComputation.SourceReference;
                Source = request.Source;
            }
            else
			{
				// A template entry with the request's name overrides the destiny and becomes the
				// source.
				MemberRequested = template.GetTemplate(name);
				if (MemberRequested != null) // user overrides name with a value
				{
                    // Alias members resolve to their final target, so the source and the constant
                    // come from the real member.
                    MemberToCall = MemberRequested.Synonym(template); // redirect alias to final target

                    Source = MemberToCall is Properties.PropertyMemberTemplate ptemp ? 
                        (IValueSource<double>)new PropertyMemberSource(ptemp) 
                        : new PropertyValueSource(MemberToCall.Name);
					// The checks run in priority order: steady constant, then writeable container,
					// then locked, then method. The first match sets exactly one source flag.
					if (MemberToCall.SteadyConstant()) // / feste wert
					{
						Computation |= ResultComputation.SourceSteadyConstant;
						Constant = MemberToCall.ConstantValue(); // translates alias to final constant target
                    }
					else if (MemberToCall.Writeable) // container
					{
						Computation |= ResultComputation.PropertyValues;
					}
					else if(MemberToCall.HasAttribute(Algebra.Optimization.OptimizeLocks3.LockAttribute))
					{
                        Computation |= ResultComputation.SourceReferenceLocked;
                    }
					else
					{
						Computation |= ResultComputation.PropertyMethod;
					}
				}
				else if (isDestiny)
				{
					// A destiny result needs a result name in the requested field; without one
					// this throws.
					if (request.Field.ResultName == null)
						throw new InvalidOperationException();

					Field = request.Field.Clone();
                    // Alternative is set to -1 so the destiny result gets a name apart from the
                    // alternative results; the alternative 0 named in the comment is not what is
                    // stored.
                    Field.ResultName = new ResultName(request.Name, competence.Period, -1); // alternative 0 is the result over the destinies
                    Source = new DestinySource(request.Name);
					Computation |= ResultComputation.SourceDestiny;
				}
				else
				{
					// With no explicit source, no template member and no destiny, the technique is
					// kept but flagged invalid with a null Source.
					Computation |= ResultComputation.SourceInvalid;
					Source = null;
				}
			}
            // Field is already set only on the destiny path. Every other path clones the request
            // field so the shared request is never changed.
            if (Field == null) // else it was set by determining the destiny source
            {
                if (request.Field.ResultName == null)
                    throw new InvalidOperationException("field without Resultname in Request " + request.Name);
                Field = request.Field.Clone();
                // The request field's name is checked above, but the clone can still come back
                // without one, so a per-competence name is filled in.
                if (Field.ResultName == null)
                {
                    Field.ResultName = new ResultName(request.Name, competence.Period, competence.Alternative);
                }
			}
		}
	}

	/// <summary>
	/// Calculation technique for Requests and Conditions
	/// </summary>
	public class TechniqueCollection : IEnumerable<ResultTechnique>
	{
		private readonly List<ResultTechnique> techniques;
		private readonly List<ConditionTechnique> conditions;


		/// <summary>
		/// Constructor, analyzed results, conditions and the template
		/// </summary>
		public TechniqueCollection(IEnumerable<ResultTechnique> tech, IEnumerable<ConditionTechnique> cond)
		{
			techniques = new List<ResultTechnique>(tech);
			conditions = new List<ConditionTechnique>(cond);
		}

		/// <summary>
		/// enumerate results again
		/// </summary>
		public IEnumerator<ResultTechnique> GetEnumerator()
		{
			return techniques.GetEnumerator();
		}

		/// <summary>
		/// implementation helper
		/// </summary>
		System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
		{
			return techniques.GetEnumerator();
		}

        /// <summary>
        /// enumerate all result targets for a specific competence
        /// </summary>
        /// <param name="competence">the competence to select by</param>
        public IEnumerable<ResultTechnique> All(ICompetence competence)
		{
			// All selects by ValidMatch only. Common and NonCommon split the same set by the
			// AggregateCommon flag, so together they cover All.
			return techniques.Where(x => x.Competence.ValidMatch(competence));
		}

        /// <summary>
        /// enumerate all result targets for a specific competence, so it is
        /// reused if by chance both result names are identical in all competences
        /// </summary>
        /// <param name="competence">the competence to select by</param>
        public IEnumerable<ResultTechnique> Common(ICompetence competence)
		{
			return techniques.Where(x => x.Competence.ValidMatch(competence) && x.Computation.HasFlag(ResultComputation.AggregateCommon));
		}

		/// <summary>
		/// enumerate all result targets for a specific competence that are not shared between the competences
		/// </summary>
		public IEnumerable<ResultTechnique> NonCommon(ICompetence competence)
		{
			return techniques.Where(x => x.Competence.ValidMatch(competence) && !x.Computation.HasFlag(ResultComputation.AggregateCommon));
		}

		/// <summary>
		/// enumerate all conditions
		/// </summary>
		public IEnumerable<ConditionRequest> Conditions => conditions.Select(x => x.Request);

		/// <summary>
		/// enumerate all conditions that have to be computed at least once independent from request
		/// </summary>
		/// <param name="competence">the competence to select by</param>
		public IEnumerable<ConditionTechnique> Condition(ICompetence competence) => conditions.Where(x => x.Competence.ValidMatch(competence));

		/// <summary>
		/// enumerate all conditions that have to be computed at least once independent from request
		/// but do not depend on alternative calculation procedures
		/// </summary>
		/// <param name="competence">the competence to select by</param>
		public IEnumerable<ConditionTechnique> CommonCondition(ICompetence competence)
		{
			return conditions.Where(x => x.Competence.ValidMatch(competence) && x.Computation.HasFlag(ResultComputation.AggregateCommon));
		}

		/// <summary>
		/// recommend use of fullindex if the raw index fits into 80 percent of the available main memory
		/// </summary>
		public bool RecommendFullIndex(int loops, bool bHalfPrec)
		{
			var c = new Microsoft.VisualBasic.Devices.ComputerInfo();
			// Only techniques with neither of the two lowest computation flags set need an index
			// buffer; which flags these are follows from the ResultComputation enum values.
			int NumIndexBuffers = techniques.Count(x => (x.Computation & (ResultComputation)3) == 0);
			// Buffer estimate is loops times buffers, scaled by 4 when bHalfPrec is not set. The
			// operands are widened to ulong so that, for example, 10,000,000 loops times 500
			// buffers does not overflow int.
			ulong total = (ulong)loops * (uint)NumIndexBuffers * (ulong)(bHalfPrec ? 1 : 4);
			// Dividing before multiplying keeps the 80 percent limit from overflowing ulong. With
			// 16 GB available the limit is 12.8 GB; integer division drops at most 4 bytes.
			return c.AvailablePhysicalMemory / 5ul * 4 > total;
		}

        /// <summary>
        /// enables usage of main memory for large data sets.
        /// </summary>
        public bool BlobEnabled { get; set; }

        /// <summary>
        /// Analyzes the cross calclulations performed by all results and conditions of all competences
        /// </summary>
        /// <param name="template">template to simulate</param>
        /// <param name="destiny">destiny </param>
        /// <param name="results">definitions of results</param>
        /// <param name="conditions">definitions of conditions</param>
        public static TechniqueCollection AnalyzeCommon(Properties.IReadonlyTemplate template, Destiny.IDestinyDefinition destiny,
			IEnumerable<ResultInitializer> results, IEnumerable<ConditionInitializer> conditions)
		{
			// Initializers are locked first so their requests cannot change while they are
			// enumerated several times below.
			foreach (var x in results)
			{
				x.Lock(); // prevent further changes
			}
			foreach (var x in conditions)
			{
				x.Lock(); // prevent further changes
			}
			// all working, parameter are candidates for caching
			// common things that have to be calculated only once between all competences are candidates for caching in clusters
			var cw = new HashSet<string>(CommonItems(results)
				   .Where(name => template.HasTemplate(name)|| results.All(x => x[name].Source != null)), StringComparer.OrdinalIgnoreCase);
			// example passive parameters of the model are shared between all alternatives
			// all working, parameter are candidates for caching
			var tlist = new List<ResultTechnique>();
			foreach (var a in results)
			{
				foreach (var z in a.Requests)
				{
					var destref = destiny.Find(z.Name);
					// A request reads from the destiny only if it has no explicit source, the
					// destiny knows the name and the template does not override it.
					bool referenceDestinyresult = z.Source == null && destref.IsValid && !template.HasTemplate(z.Name);

                    // Destiny results are the same for every alternative, so only alternative 0
                    // creates a technique for them. This avoids duplicate targets.
                    if (!referenceDestinyresult || a.Competence.Alternative == 0) // import results only from one alternative
					{                       
                        // Each technique gets its own Competence copy, so later changes to the
                        // initializer's competence do not reach it.
                        var task = new ResultTechnique(z, new Competence(a.Competence), template, referenceDestinyresult); // a copy of CometenceData
						if (cw.Contains(z.Name)) // two things in this model ar the same for all, can live in cross-alternative parting period
						{
							task.Computation |= ResultComputation.AggregateCommon;
						}
						tlist.Add(task);
					}
				}
			}
			// all working, parameter are candidates for caching
			var cwc = new HashSet<string>(CommonItems(conditions).Where(name => 
			template.HasTemplate(name)|| conditions.All(x => x[name].Source != null)), StringComparer.OrdinalIgnoreCase);
			var clist = new List<ConditionTechnique>();
			foreach (var a in conditions)
			{
				foreach (var z in a.Requests)
				{
					// The condition's name is taken from its request, so Name and Request.Name
					// always agree.
					var task = new ConditionTechnique(z.Name, z, new Competence(a.Competence)); // a copy of CometenceData
					if (cwc.Contains(z.Name)) // two things in this model ar the same for all, can live in cross-alternative parting period
					{
						task.Computation |= ResultComputation.AggregateCommon;
					}
					// skip if results from different alternatives are not used in a condition!                    
					if (!task.Computation.HasFlag(ResultComputation.SourceDestiny) || a.Competence.Alternative == 0) // import results from first alternative only
					{
						clist.Add(task);
					}
				}
			}
			return new TechniqueCollection(tlist, clist);
		}

		/// <summary>
		/// collects all names of an collection of requests that are requested all over the competences
		/// </summary>
		/// <param name="results">each definition of results in an alternative or competence</param>
		private static HashSet<string> CommonItems(IEnumerable<IRequestInitializer> results)
		{
			// Case-insensitive so that names differing only in case count as the same request
			// across competences.
			var union = new HashSet<string>(StringComparer.OrdinalIgnoreCase);
			bool bInit = true;
			foreach (var c in results)
			{
				// The first collection seeds the set and every later one intersects it, so only
				// names requested by every competence remain. No collections gives an empty set,
				// and so does a single empty one.
				if (bInit)
				{
					union.UnionWith(c.Requests.Select(x => x.Name));
					bInit = false;
				}
				else
				{
					union.IntersectWith(c.Requests.Select(x => x.Name));
				}
			}
			return union;
		}
	}
	/// <summary>
	/// A result to compute by simulation newly, generated to optimize computations
	/// </summary>
	[DebuggerDisplay("ConditionTechnique {Name}")]
    public class ConditionTechnique : IResultDefinition<bool>, IResultSourceAndTarget<bool>
    {
        /// <summary>
        /// name (key)
        /// </summary>
        public readonly string Name;

        /// <summary>
        /// computation steps needed
        /// </summary>
        public ResultComputation Computation { get; set; }


		/// <summary>
		/// field to analyse
		/// </summary>
		public ConditionField Field { get; }


		/// <summary>
		/// estination and description in a vector
		/// </summary>
		IResultField<bool> IResultDefinition<bool>.Field => Field;

        /// <summary>
        /// optional override for default hit count summary
        /// </summary>
        public ResultType Result { get; set; }

        /// <summary>
        /// condition to check
        /// </summary>
        public readonly ConditionRequest Request;

        /// <summary>
        /// source of the value
        /// </summary>
        public readonly IValueSource<bool> Source; // can be null of Constant

		/// <summary>
		/// by request of a user
		/// </summary>
		public readonly Properties.PropertyValueTemplate MemberRequested;

		/// <summary>
		/// target of the call dereferenced from the corresponding dummy parameter of the user member
		/// </summary>
		public readonly Properties.PropertyValueTemplate MemberToCall;

		/// <summary>
		/// Competence of the result
		/// </summary>
		public Competence Competence { get; }

        /// <summary>
        /// is condition constant
        /// </summary>
        public bool Constant { get; }

        /// <summary>
        /// final name of the Field
        /// </summary>
        public IResultName ResultName => (IResultName)Field.ResultName ??
            new ResultName(Name, Competence.Period, Competence.Alternative);

        /// <summary>
        /// source of the value
        /// </summary>
        IValueSource<bool> IResultSourceAndTarget<bool>.Source => Source;

        /// <summary>
        /// target of the value in the result vector
        /// </summary>
        IResultName IResultSourceAndTarget<bool>.Target => ResultName;

        /// <summary>
        /// constructor
        /// </summary>
        /// <param name="name">generic name of the result (key)</param>
        /// <param name="request">definition of the hitcounter</param>
        /// <param name="competence">competence passed as is</param>
        public ConditionTechnique(string name, ConditionRequest request, Competence competence)
        {
            Name = name;
			Competence = competence;
            Field = request.Field;
            Request = request;
            Source = request.Source;
        }
    }
}
