/*
 * Emits C# source text for the IPredecessor interface, with one member per PredecessorReference,
 * and for several nested classes that implement it in different ways. The implementations take
 * values from constants read out of a PropertyProvider, from zero values, by forwarding to an
 * ISmartPrevious, through typed property accessors, or by calling members of a foreign class. Each
 * Define method writes into the CodingParameter's writer between BeginBlock and EndBlock calls
 * with matching numbers. The shared Implement helper writes one explicit interface member per
 * reference.
 */
using Evdavik.Properties;
using System;
using System.CodeDom;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
namespace Evdavik.Compiler
{
	public class PredecessorWrap
	{
		/// <summary>
		/// Snapshot taken once in the constructor, so every Define call emits the same members in
		/// the same order.
		/// </summary>
		readonly IReadOnlyCollection<PredecessorReference> m_references;
		public PredecessorWrap(IEnumerable<PredecessorReference> reference)
		{
			m_references=reference.ToList();
		}
		public void DefineInterface(CodingParameter cp)
		{
			// The interface extends IPrevious, so every implementing class emitted below also
			// writes IPrevious.GetValue<T> and IsNull.
			cp.BeginBlock(30,"internal interface IPredecessor : "+typeof(IPrevious).FullName);
			foreach(var pvt in m_references)
			{
				// A property reference becomes "Type Name { get; }" and a method reference becomes
				// "Type Name();".
				cp.writer.WriteLine("{0} {1}{2}",pvt.CodeTypeName,pvt.Member,pvt.IsProperty?" { get; }":"();");
			}
			cp.EndBlock(30);
		}

		/// <summary>
		/// Example: a property reference "int Sales" with returnstatement "m_Sales" gives "int
		/// IPredecessor.Sales { get { return m_Sales;}}". The method form gives "int
		/// IPredecessor.Sales() { return m_Sales;}".
		/// </summary>
		protected void Implement(CodingParameter cp,PredecessorReference pvt,string returnstatement)
		{
			cp.writer.WriteLine(pvt.IsProperty ? "{0} {3}.{1} {{ get {{ return {2};}}}}" : "{0} {3}.{1}() {{ return {2};}}",
				pvt.CodeTypeName,pvt.Member,returnstatement,"IPredecessor");
		}
		/// <summary>
		/// A reference with a PredFirstAttribute C# snippet returns that snippet directly. Every
		/// other reference gets a private m_&lt;Member&gt; field, which the constant wrap
		/// constructors fill.
		/// </summary>
		private void ConstImplementation(CodingParameter cp)
		{
			foreach(var pvt in m_references)
			{
				var csharpcode=pvt.Attributes.GetAttribute<string>(AccessorAttributes.PredFirstAttribute);
				if(string.IsNullOrEmpty(csharpcode))
				{
					cp.writer.WriteLine("private {0} m_{1};",
				pvt.CodeTypeName,pvt.Member);
					Implement(cp,pvt,"m_"+pvt.Member);
				} else{
					Implement(cp,pvt,csharpcode);
				}
			}
		}
		public void DefineConstInterfaceImplementation(CodingParameter cp)
		{
			cp.BeginBlock(31,"internal class ConstPredecessorWrap : IPredecessor, IConstPrevious");
			ConstImplementation(cp);
			cp.BeginBlock(32,"internal ConstPredecessorWrap(PropertyProvider pp)");
			foreach(var pvt in m_references)
			{
				// References carrying PredFirstAttribute are skipped here because
				// ConstImplementation gave them no m_ field to assign.
				if(pvt.Attributes.HasAttribute(AccessorAttributes.PredFirstAttribute.id)) continue;
                // For member Sales this emits: m_Sales=pp["Sales"];
                cp.writer.WriteLine("m_{0}=pp[\"{0}\"];",pvt.Member);
			}
			cp.EndBlock(32);
			cp.writer.WriteLine("public bool IsNull { get { return false;}}");
			cp.BeginBlock(33,"T IPrevious.GetValue<T>(string key)");
			// The constant wrap supports only the typed members, so the string-keyed lookup throws
			// in the generated code.
			cp.writer.WriteLine("throw new NotImplementedException();");
			cp.EndBlock(33);
			cp.EndBlock(31);
		}

		public void DefineGenericInterfaceImplementation(CodingParameter cp)
		{
			cp.BeginBlock(31,"internal class GenericPredecessorWrap : IPredecessor");
			cp.writer.WriteLine("private readonly "+typeof(ISmartPrevious).FullName+" m_target;");
			foreach(var pvt in m_references)
			{
				if(pvt.MemberKey.IsEmpty)
				{
					Implement(cp,pvt,"m_target.GetValue<"+pvt.CodeTypeName+">(\""+pvt.Member+"\")");
				} else{
					Implement(cp,pvt,
						string.Format("m_target.{0}<{1}>(new IDType<Prop>({2})/*{3}*/)","GetValue",pvt.CodeTypeName,pvt.MemberKey.Index,pvt.Member));
				}
			}
			cp.BeginBlock(32,"internal GenericPredecessorWrap("+typeof(ISmartPrevious).FullName+" pp)");
			// The generated constructor rejects a null target, and also rejects a target that
			// already implements IPredecessor.
			cp.writer.WriteLine("if (pp==null) throw new ArgumentNullException(\"GenericPredecessorWrap.pp\");");
			cp.writer.WriteLine("if (pp is IPredecessor) throw new InvalidOperationException(\"Using GenericPredecessorWrap although not necessary\");");
			cp.writer.WriteLine("m_target = pp;");
			cp.EndBlock(32);
			cp.BeginBlock(33,"T IPrevious.GetValue<T>(string key)");
			cp.writer.WriteLine("return m_target.GetValue<T>(key);");
			cp.EndBlock(33);
			cp.writer.WriteLine("public bool IsNull { get { return m_target.IsNull;}}");
			cp.EndBlock(31);
		}
		public void DefineZeroInterfaceImplementation(CodingParameter cp)
		{
			cp.BeginBlock(31,"internal class ZeroPredecessorWrap : IPredecessor");
			foreach(var pvt in m_references)
			{
                // Each member returns the zero of its data type as a literal. It is formatted with
                // the invariant culture so the emitted code does not depend on the current
                // culture.
                Implement(cp,pvt,Convert.ToString(Conversion.Primitives.GetZero(pvt.DataType),System.Globalization.CultureInfo.InvariantCulture));
			}
			cp.BeginBlock(33,"T IPrevious.GetValue<T>(string key)");
			cp.writer.WriteLine("return default(T);");
			cp.EndBlock(33);
			// The private constructor plus the static Instance make the generated zero wrap a
			// single shared object.
			cp.writer.WriteLine("private ZeroPredecessorWrap() {}");
			cp.writer.WriteLine("internal static readonly ZeroPredecessorWrap Instance = new ZeroPredecessorWrap(); ");
			cp.writer.WriteLine("public bool IsNull { get { return true;}}");
			cp.EndBlock(31);
		}

		public void DefineAccessorBasedInterfaceImplementation(CodingParameter cp)
		{
			cp.BeginBlock(31,"internal class AccessorBasedPredecessorWrap : IPredecessor");
			cp.writer.WriteLine("private readonly "+typeof(PropertyProvider).FullName+" m_target;");
			foreach(var pvt in m_references)
			{
				// One typed accessor field per reference, named a_pred_<Member>. It is indexed
				// with m_target on every read.
				cp.writer.WriteLine("private " + typeof(IPropertyAccessor).FullName + "<" + pvt.CodeTypeName + "> a_pred_" + pvt.Member + ";");
			}
			foreach(var pvt in m_references)
			{
				Implement(cp,pvt,"a_pred_" + pvt.Member + "[m_target]");
			}
			cp.BeginBlock(32,"internal AccessorBasedPredecessorWrap("+typeof(PropertyProvider).FullName+" target)");
			cp.writer.WriteLine("m_target = target;");
			cp.writer.WriteLine("var t = m_target.Template;");
			foreach(var pvt in m_references)
			{
				// Accessors are resolved once in the generated constructor from the target's
				// Template, not on each read.
				cp.writer.WriteLine("a_pred_" + pvt.Member + " = t.SafeAccessorOf<"+pvt.CodeTypeName+">(\""+pvt.Member+"\");");
			}
			cp.EndBlock(32);
			cp.BeginBlock(33,"T IPrevious.GetValue<T>(string key)");
			cp.writer.WriteLine("return (T)m_target.get_ItemObject<T>(key);");
			cp.EndBlock(33);
			cp.writer.WriteLine("public bool IsNull { get { return false;}}");
			cp.EndBlock(31);
		}

		public void DefineForeignClassImplementation(CodingParameter cp,string foreignclassname,ICallMethod foreignclasstemplate)
		{
			// Dots become underscores so the name is a valid identifier: "Ns.Foo" gives
			// "Ns_FooWrap". This matches ForeignClass.WrapperClassName in VorjahresCode.
			string WrapperClassName=foreignclassname.Replace('.','_')+"Wrap";
			cp.BeginBlock(31,"internal class "+WrapperClassName+" : IPredecessor");
			cp.writer.WriteLine("private readonly "+foreignclassname+" m_target;");
			foreach(var pvt in m_references)
			{
                // Members the foreign template reports as methods are called with "()"; all others
                // are read directly.
                string suffix=foreignclasstemplate.MemberType(pvt.Member)==CompiledMemberType.method ? "()" : string.Empty;
				Implement(cp,pvt,"m_target." + pvt.Member + suffix);
			}
			cp.BeginBlock(32,"internal "+WrapperClassName+"("+foreignclassname+" pp)");
			cp.writer.WriteLine("m_target = pp;");
			cp.EndBlock(32);
			cp.writer.WriteLine("public bool IsNull { get { return false;}}");
			cp.BeginBlock(33,"T IPrevious.GetValue<T>(string key)");
			cp.writer.WriteLine("throw new NotImplementedException();");
			cp.EndBlock(33);
			cp.EndBlock(31);
		}
		/// <summary>
		/// Same body as the constant wrap, but named "&lt;class&gt;ConstWrap" and not implementing
		/// IConstPrevious. Its constructor takes a PropertyProvider, not the foreign class.
		/// </summary>
		public void DefineForeignConstClassImplementation(CodingParameter cp,string foreignclassname,ICallMethod foreignclasstemplate)
		{
			string WrapperClassName2=foreignclassname.Replace('.','_')+"ConstWrap";
			cp.BeginBlock(31,"internal class "+WrapperClassName2+" : IPredecessor");
			ConstImplementation(cp);
			cp.BeginBlock(32,"internal "+WrapperClassName2+"("+typeof(PropertyProvider).FullName+" pp)");
			foreach(var pvt in m_references)
			{
				if(pvt.Attributes.HasAttribute(AccessorAttributes.PredFirstAttribute.id)) continue;
                cp.writer.WriteLine("m_{0}=pp[\"{0}\"];",pvt.Member);
			}
			cp.EndBlock(32);
			cp.writer.WriteLine("public bool IsNull { get { return false;}}");
			cp.BeginBlock(33,"T IPrevious.GetValue<T>(string key)");
			cp.writer.WriteLine("throw new NotImplementedException();");
			cp.EndBlock(33);
			cp.EndBlock(31);
		}
	}
}
