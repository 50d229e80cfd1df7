/*
 * Hands each template passed to Modify to a caller-given delegate, which changes the template
 * directly.
 */
namespace Evdavik.Properties
{
    using System;

    /// <summary>
    /// direkte Manipulation des Templates;
    /// </summary>
    public class GenericTemplateModifier : ITemplateModifier
    {
        private readonly Action<PropertyTemplate> m_action;
        
        public GenericTemplateModifier(Action<PropertyTemplate> action)
        {
            // A null delegate is rejected here, so Modify never checks it.
            this.m_action = action ?? throw new ArgumentNullException();
        }

        public void Modify(PropertyTemplate template)
        {
            this.m_action(template);
        }
    }
}
