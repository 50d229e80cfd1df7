/*
 * Base for an options page that is both page factory and its own creator: CreateControl forwards
 * to the subclass's CreatePage, and CreateOptionsCreator hands back this instance unless a
 * subclass returns another creator.
 */
using Evdavik.Documents;
using System.Collections.Generic;
using System.Windows.Forms;

namespace Evdavik.BasicApp
{
    public abstract class OptionsPageDefinition : IOptionsCreator
    {
        public OptionsPageDefinition(string name, string text)
        {
            this.name = name;
            this.Text = text;
        }

        public abstract UserControl CreatePage(IFormOptions form, IDocument doc);

        public System.Windows.Forms.Control CreateControl(IFormOptions form, IDocument doc)
        {
            return CreatePage(form, doc);
        }

        /// <summary>
        /// Called before any page is created
        /// </summary>
        /// <remarks>Return the creator that should be exececuted, not necessarily this</remarks>
        public virtual IOptionsCreator CreateOptionsCreator(IDocument doc,IEnumerable<IOptionsCreator> otherCreators)
        {
            // The default ignores doc and otherCreators and keeps this definition.
            return this;
        }

        public string name { get; }

        public string Text { get; }
    }
}
