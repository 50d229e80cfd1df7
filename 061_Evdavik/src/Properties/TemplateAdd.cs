namespace Evdavik.Properties
{
    using System;

    /// <summary>
    /// Fügt dem Template eine Property hinzu
    /// überschreibung ist möglich
    /// </summary>
    public class TemplateAdd : ITemplateModifier
    {
        private readonly Func<PropertyValueTemplate> m_creator;
        
        public TemplateAdd(Func<PropertyValueTemplate> action)
        {
            // The factory runs once per Modify call, so each template receives a freshly created
            // value template.
            this.m_creator = action ?? throw new ArgumentNullException();
        }

        public void Modify(PropertyTemplate template)
        {
            // AddValue is used here, whereas TemplateOverwrite uses OverwriteValue for replacing
            // an existing entry.
            template.AddValue (this.m_creator());
        }
    }
}
