/*
 * Replaces a property in each template given to Modify, through OverwriteValue, with a value
 * template the creator makes on every call.
 */
namespace Evdavik.Properties
{
    using System;

    /// <summary>
    /// bełegt dem gegeben Template eine Property
    /// </summary>
   public class TemplateOverwrite : ITemplateModifier
    {

        private readonly Func<PropertyValueTemplate> m_creator;
        
        public TemplateOverwrite(Func<PropertyValueTemplate> action)
        {
            this.m_creator = action ?? throw new ArgumentNullException();
        }

        public void Modify(PropertyTemplate template)
        {
            template.OverwriteValue(this.m_creator());
        }
    }

}
