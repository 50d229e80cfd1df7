/*
 * Fills a template analysis with one node per property template and one per parameter. CreateItems
 * first maps every template of the provider template to a FormulaItem through CreateItem and adds
 * it. It then turns every parameter template into a ParameterItem node whose initial constant is
 * read from the parameter provider. Both creation methods are virtual, so a subclass can change
 * the mapping.
 */
using System;
using Evdavik.Algebra.Analysis;
using Evdavik.Algebra.Variables;
using Evdavik.Properties;

namespace Evdavik.Algebra.Optimization
{
    public class ItemFactory
    {
        public void CreateItems(TemplateAnalysis2 ta, PropertyTemplate template, PropertyProvider JAParameter)
        {
            // The template must be a ProviderTemplate; the cast throws otherwise.
            foreach (PropertyValueTemplate pvt in ((ProviderTemplate)template).GetTemplates())
            {
                FormulaItem fi = CreateItem(pvt);
                // The base CreateItem throws instead of returning null, so this check matters only
                // for overrides.
                if (fi == null)
                {
                    fi = null;
                    throw new InvalidOperationException(pvt.Name + " invalid template type " + pvt.GetType().FullName);
                }
                ta.AddProp(fi);
            }
            foreach (PropertyValueTemplate pvt in JAParameter.Template.GetTemplates())
            {
                // Any failure while creating a parameter node is rethrown with the parameter name,
                // keeping the original as the inner exception.
                try
                {
                    CreateParameterItem(ta, pvt, JAParameter);
                }
                catch (Exception e) { throw new InvalidProgramException("invalid constant analysis on " + pvt.Name, e); }
            }
        }
        public virtual FormulaItem CreateItem(PropertyValueTemplate pvt)
        {
            FormulaItem fi;
            // Plain value templates become DataItem, formulas ExecutableItem and delegates
            // FunctionItem; method templates become UnknownItem and are therefore treated as
            // mercurial.
            if (pvt is PropertyDataTemplate || pvt is PropertyFieldTemplate || pvt is PropertyPropertyTemplate)
                fi = new DataItem(pvt);
            else if (pvt is PropertyFormulaTemplate)
                fi = new ExecutableItem((PropertyFormulaTemplate)pvt);
            else if (pvt is PropertyDelegateTemplate)
                fi = new FunctionItem(pvt);
            else if (pvt is PropertyMethodTemplate)
                fi = new UnknownItem(pvt.Name);
            else
            {
                fi = null;
                throw new InvalidOperationException(pvt.Name + " invalid template type " + pvt.GetType().FullName);
            }
            return fi;
        }
        public virtual PropertyAnalysis2 CreateParameterItem(TemplateAnalysis2 ta, PropertyValueTemplate pvt, Properties.PropertyProvider parameter)
        {
            // ParameterItem prefixes the name with "_param_", which is the key
            // FunctionItem.UpdateDependencies looks up for the "Parameter" group.
            PropertyAnalysis2 pa = new PropertyAnalysis2(ta, new ParameterItem(pvt.Name));
            pa.SetInitialConstant(pvt.get_Value(parameter));
            ta.AddProp(pa);
            return pa;
        }
    }
}
