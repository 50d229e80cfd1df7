/*
 * Contracts for pluggable option pages: a creator gives a page title and builds its control for an
 * options form and document, and the form reports apply and help clicks through events.
 */
using System;
using System.Windows.Forms;

namespace Evdavik.Documents
{
    public delegate void ApplyClickedHandler(bool bOK);
    public delegate void HelpClickedHandler(TabPage page);
    public interface IFormOptions
    {
        event ApplyClickedHandler ApplyClicked;
        event HelpClickedHandler HelpClicked;

        Boolean DesignMode { get; }
    }

    public interface IOptionsCreator
    {
        Control CreateControl(IFormOptions form, IDocument doc);
        string Text { get; }
        
    }
}
