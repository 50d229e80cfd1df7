/*
 * Builds once a template of the double-valued figures inventory snapshots carry, from Marktwert to
 * CURKurs, and compiles it into a generated class InventoryItem that derives from SnapShot. The gc
 * property creates a new code environment on each read, with namespace, imports and two local
 * assemblies; Template takes one such environment, gives its single class the template and two
 * code sections, and caches the compiled result in m_template.
 */
using System.Linq;
using Evdavik.Properties;
using Evdavik.Compiler;

namespace norlebex.Assets
{
   internal static class InventoryTemplate
   {
      /// <summary>
      /// Compiled template cache; null until Template is first read.
      /// </summary>
      private static PropertyTemplate m_template;        
      private static CodeEnvironment gc {
         get {
            CodeEnvironment ce = new CodeEnvironment("Evdavik.Generic.Inv");
            GeneratedClass gcl = new GeneratedClass("InventoryItem", typeof(Evdavik.Inventory.SnapShot));
            ce.classes.Add(gcl);
            ce.imports.Add("Evdavik.Properties");
            ce.imports.Add("Evdavik.Inventory");            
            ce.referencedassemblies.Add(CodeEnvironment.LocalDll("Evdavik.dll"));
            ce.referencedassemblies.Add(CodeEnvironment.LocalDll("Evdavik.Framework.dll"));
            return ce;
         }
      }
      
       public static PropertyTemplate Template {
         get {
            // Built on first read only; later reads return the cached template.
            if (m_template == null) {
               PropertyTemplate pt = new PropertyTemplate(null);
               pt.AddValue(new PropertyDataTemplate<double>("Marktwert"));               
               pt.AddValue(new PropertyDataTemplate<double>("AHK"));
               pt.AddValue(new PropertyDataTemplate<double>("UHK"));
               pt.AddValue(new PropertyDataTemplate<double>("Nominal"));
               pt.AddValue(new PropertyDataTemplate<double>("Abschreibung"));
               pt.AddValue(new PropertyDataTemplate<double>("Buchwert"));
               pt.AddValue(new PropertyDataTemplate<double>("NRG"));
               pt.AddValue(new PropertyDataTemplate<double>("NRGCUR"));
               pt.AddValue(new PropertyDataTemplate<double>("WB"));
               pt.AddValue(new PropertyDataTemplate<double>("RG"));
               pt.AddValue(new PropertyDataTemplate<double>("Ertrag"));
               pt.AddValue(new PropertyDataTemplate<double>("CURPreis"));
               pt.AddValue(new PropertyDataTemplate<double>("CURKurs"));
               // The field list must be complete before Initialize and compilation.
               pt.Initialize();
               CompilerOptions co = new CompilerOptions();
               co.flags = CompilerFlags.KeepCopyFrom;
               // Read once into ce because each read of gc builds a new environment, so repeated
               // gc reads would edit different objects.
               CodeEnvironment ce = gc;
               ce.classes.First().template = pt;
               ce.classes.First().AddSection(new MemberCodeSection());
               ce.classes.First().AddSection(new CopyFromCodeSection());
               m_template = PrepareCompiledTemplate.SingleTemplate(ce, co);
            }
            return m_template;
         }
      }
   }
}
