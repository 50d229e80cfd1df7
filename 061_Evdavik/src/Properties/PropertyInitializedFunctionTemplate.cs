/*
 * Template for a property whose value comes from an initialized external function; the function's
 * external function is passed to the delegate template base. Dependency and const queries are
 * forwarded to the function. During code generation, if the function cannot code itself, a
 * "Template" section is registered, which later emits a line creating the complex property. The
 * "Member" section emits a double-returning method that either wraps inline code from the function
 * or reads through a stored IComplexPropertySource whose creator is registered in the coding
 * parameter.
 */
using System.Collections.Generic;
using Evdavik.Compiler;

namespace Evdavik.Properties
{
    /// <summary>
    /// a PropertyValueTemplate that represents a method
    /// </summary>
    public class PropertyInitializedFunctionTemplate : PropertyDelegateTemplate
    {
        protected InitializedExternalFunction m_function;
        
        /// <summary>
        /// initialize a new instance of the PropertyInitializedFunctionTemplate class
        /// </summary>
        /// <param name="name">name of the template</param>
        /// <param name="fn">the initialized function behind the template</param>
        public PropertyInitializedFunctionTemplate(string name, InitializedExternalFunction fn) : base(name, fn.ExternalFunction, true)
        {
            m_function = fn;
        }

        /// <summary>
        /// create a copy of the values.
        /// </summary>
        /// <returns>copy of the values</returns>
        public override PropertyValueTemplate Clone()
        {
            // The function is cloned too, and Method is repointed to the clone's external
            // function, so the copy does not share the original's function.
            var ret = ((PropertyInitializedFunctionTemplate)base.Clone());
            ret.m_function = m_function.Clone();
            ret.Method = ret.m_function.ExternalFunction;
            return ret;
        }

        public override Evdavik.Algebra.Dependency[] DependsFrom()
        {
            return m_function?.DependsFrom();
        }

        public override PropertyValueTemplate.ConstResult IsConst()
        {
            return m_function.IsConst();
        }

        public InitializedExternalFunction InitializedFunction { get { return m_function; } }

        public override void RegisterEnvironment(CodingParameter cp)
        {
            var ipcs = InitializedFunction as ICodedPropertySource;
            // Only functions that do not code themselves need the "Template" section;
            // AddSectionIfNotPresent keeps one such section per class however many templates ask
            // for it.
            if (!ipcs.CodeProperty(cp))
            {
                cp.CurrentClass.AddSectionIfNotPresent("Template", () => new TemplateCodeSection());                
            }
        }

        public override void GenerateCode(string section, CodingParameter cp)
        {
            if (section  == "Template")
            {
                var ipcs = InitializedFunction as ICodedPropertySource;
                // For a member named Rate, this emits m_Rate =
                // ((CompiledTemplate)Template).SafeCreateComplexProperty("Rate", null); using the
                // full type name of CompiledTemplate.
                if (!ipcs.CodeProperty(cp))
                {
                    // a normal thing
                    cp.writer.WriteLine("m_{0} = (({1})Template).{2}(\"{0}\", null);", m_name, typeof(CompiledTemplate).FullName,"SafeCreateComplexProperty");
                }
            }
            else if (section=="Member")
            {
                bool isreal = false;
                // Locking is used only when it is enabled, the data type is primitive and the
                // group lock creates a lock variable; because of short-circuiting, the lock
                // variable is requested only when the first two conditions hold.
                var tryLock = cp.TryLocking && DataType.IsPrimitive && cp.GroupLock.CreateLockVariable(cp, Name, CodeTypeName);
                
                var ipcs = InitializedFunction as ICodedPropertySource;
                // With delegate code enabled and a non-empty code string, the code is emitted as a
                // private ext_ method, and the public method calls it.
                if (cp.UseDelegateCode)
                {
                    var dcode = ipcs?.ToCodeString(cp);
                    if (!string.IsNullOrEmpty(dcode))
                    {
                        cp.BeginBlock(99,"private double ext_"+Name+"()");
                        cp.writer.WriteLine(dcode);
                        cp.EndBlock(99);
                        isreal = true;
                    }
                }
                if (isreal)
                {                    
                    cp.BeginBlock(7,CodeModifier+" double "+Name+"()");
                    if (tryLock) cp.GroupLock.CreateLockGet(cp, Name, "ext_" + Name + "()", CodeTypeName, new List<string>());
                    else cp.writer.WriteLine("return (double)ext_{0}();",Name);
                }
                else { 
                    // Registers the creator under the member name; Add throws if a creator with
                    // that name, ignoring case, already exists.
                    cp.delegates.Add(Name, new InitializedPropertyCreator(InitializedFunction));
                    // The emitted field is the one the Template section assigns, such as m_Rate,
                    // and it is read through GetValue(this).
                    cp.writer.WriteLine("private IComplexPropertySource m_"+Name+";");
                    cp.BeginBlock(7,CodeModifier+" double "+Name+"()");
                    if (tryLock) cp.GroupLock.CreateLockGet(cp, Name, "m_" + Name + ".GetValue(this)", CodeTypeName, new List<string>());
                    else cp.writer.WriteLine("return (double)m_{0}.GetValue(this);",Name);
                }
                // Closes block 7, which either branch opened.
                cp.EndBlock(7);
            }
            else base.GenerateCode(section, cp);
        }
    }
}
