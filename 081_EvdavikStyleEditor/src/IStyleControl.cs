/*
 * The contract for editor controls that load values from a shared key-to-StyleValue dictionary,
 * write them back into it, and report user edits.
 */
using System;
using System.Collections.Generic;
using System.Collections;
using Evdavik.Styles;

namespace Evdavik.StyleEditor
{
    public interface IStyleControl
    {
        event EventHandler ValueModified;
        void GetSelectedValue(IDictionary<string, StyleValue> content);
        void SetSelectedValue(IDictionary<string, StyleValue> content);
    }
}
