/*
 * A code section named "Vorjahr" that adds predecessor support to the generated class.
 * RegisterEnvironment runs first: it adds the interfaces to the current class and fixes how IDType
 * keys are chosen. CreateNestedCode, inside the "Member" section, emits the IPrevious members and
 * the predecessor member code. CreateNamespaceCode emits the IPredecessor interface and its
 * wrapper classes through PredecessorWrap. Both methods select templates with HasPred and both
 * include the foreign classes registered through AddForeignClass.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Evdavik.Properties;
using Evdavik.Collections;
using System.CodeDom;

namespace Evdavik.Compiler
{
	public class VorjahresCode:CodeSection
	{
		#region Data
		public const string SectionName="Vorjahr";
		public const string PredecessorInterface = "IPredecessor";
		public const string ConstPreviousInterface = "IConstPrevious";

		/// <summary>
		/// A foreign class that should get an IPredecessor wrapper. WrapperClassName must produce
		/// the same name that PredecessorWrap gives the class it emits.
		/// </summary>
		internal class ForeignClass
		{
			public readonly string classname;
			public readonly ICallMethod template;
			public readonly bool AssumeConstant;
			public ForeignClass(string classname,ICallMethod template,bool AssumeConstant)
			{
				if(template==null) throw new ArgumentNullException("template");
				this.classname=classname;this.template=template;
				this.AssumeConstant=AssumeConstant;
			}
			public string WrapperClassName {get{return classname.Replace('.','_')+  (AssumeConstant ? "ConstWrap" : "Wrap");}}
		}
		/// <summary>
		/// Stays at None, the enum's first member, until RegisterEnvironment sets it.
		/// </summary>
		IDTypeOption idTypeOption;
		enum IDTypeOption{None,Use,Create};
		private readonly List<ForeignClass> m_foreign=new List<ForeignClass>();
		#endregion
		#region Constructors
		public VorjahresCode()
		{
			Name=SectionName;
		}
		#endregion
		#region Overrides

		public override void RegisterEnvironment(CodingParameter cp)
		{
			cp.CurrentClass.AddInterface(PredecessorInterface);
			cp.CurrentClass.AddInterface<IPreviousProvider>(true);
			cp.CurrentClass.AddInterface<IConstPreviousProvider>(true);
			// Create takes precedence over Use when both options are set.
			if(cp.CreateIDTypeIfPossible)
			{
				idTypeOption=IDTypeOption.Create;
			} else if(cp.UseIDTypeIfPossible)
			{
				idTypeOption=IDTypeOption.Use;
			} else
			{
				idTypeOption=IDTypeOption.None;
			}
		}

		public override void CreateNestedCode(string parentSection,IEnumerable<ICodeGenerator>generator,CodingParameter cp)
		{
			if(parentSection=="Member")
			{
				cp.BeginRegion(1,"Predecessor Support");
				// The generated class answers string-keyed predecessor lookups from its own values
				// and is never null.
				cp.writer.WriteLine("T IPrevious.GetValue<T>(string key) { return get_ItemObject<T>(key);}");
				cp.writer.WriteLine("bool IPrevious.IsNull { get { return false; }}");
				var Member=PredecessorMember.Create(cp.CurrentClass.baseclass,cp.CurrentClass.template);
				var prev=(PrevPeriod)cp.cga.PrevPeriodCall;
				Member.ImplementCommon(cp,
                    generator.OfType<PropertyValueTemplate>()
					.Where(x=>HasPred(x,prev) ));
				Member.Implement(cp,m_foreign);
				cp.EndRegion(1);
			}
		}

		/// <summary>
		/// A template has a predecessor when it carries the Predecessor attribute or when its name
		/// is listed in the previous-period call.
		/// </summary>
		protected bool HasPred(PropertyValueTemplate pvt,PrevPeriod prev)
		{
            if (pvt == null) return false;
            if (pvt.GetAttribute<bool>(AccessorAttributes.PredecessorAttribute)) return true;
            return prev.Contains(pvt.Name);
		}

		/// <summary>
		/// Use returns an existing ID and Create registers one. None returns Empty, which makes
		/// PredecessorWrap fall back to name-based lookups.
		/// </summary>
		IDType<Prop> CreateIDType(string key)
		{
			switch(idTypeOption)
			{
				case IDTypeOption.Use: return IDType<Prop>.GetIfExists(key);
				case IDTypeOption.Create: return IDType<Prop>.RegisterExplicit(key);
				default: return IDType<Prop>.Empty;
			}
		}

		public override void CreateNamespaceCode(IEnumerable<ICodeGenerator>generator,CodingParameter cp)
		{
			cp.BeginRegion(26,"Predecessor");
			var prev=(PrevPeriod)cp.cga.PrevPeriodCall;
			var w=new PredecessorWrap(
                generator.OfType<PropertyValueTemplate>()
				.Where(x=>HasPred(x,prev))
				.Select(pvt=>new PredecessorReference(pvt.Name,pvt.CompiledMemberType(),pvt.CodeTypeName,
                                                      pvt.DataType,pvt,CreateIDType(pvt.Name))));
			// The interface is written before the wrapper classes that implement it.
			w.DefineInterface(cp);
			w.DefineConstInterfaceImplementation(cp);
			w.DefineZeroInterfaceImplementation(cp);
			w.DefineGenericInterfaceImplementation(cp);
			w.DefineAccessorBasedInterfaceImplementation(cp);
			foreach(var source in m_foreign)
			{
				// AssumeConstant selects the wrapper that copies values once, instead of the one
				// that forwards each read to the foreign object.
				if(source.AssumeConstant) w.DefineForeignConstClassImplementation(cp,source.classname,source.template);
					else w.DefineForeignClassImplementation(cp,source.classname,source.template);
			}
			cp.EndRegion(26);
		}
		#endregion

		/// <summary>
		/// Only classes added before CreateNestedCode and CreateNamespaceCode run are included in
		/// the generated code.
		/// </summary>
		public void AddForeignClass(string classname, ICallMethod template,bool bAssumeConstant)
		{
			this.m_foreign.Add(new ForeignClass(classname,template,bAssumeConstant));
		}
	}
}
