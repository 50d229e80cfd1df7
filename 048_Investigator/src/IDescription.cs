using System;
using System.Collections.Generic;

namespace Investigator
{
    /// <summary>
    /// Flags: html is combined with inner or outer, so htmlinner is html|inner (3) and htmlouter is
    /// html|outer (5); ascii is zero, meaning no flag is set.
    /// </summary>
    [Flags]
    public enum DescriptionType
    {
        ascii = 0, 
        
        html = 1,
        inner = 2,
        outer = 4,
        InnerOuter = 6,
        htmlouter = 5,
        htmlinner = 3,
        value = 16
    }

    public interface IDescription
    {
        /// <summary>
        /// Implementations add their description lines to the content list passed in, in the form
        /// the type flags ask for.
        /// </summary>
        void Description(DescriptionType type, List<string> content);
    }



    /// <summary>
    /// Marks where a value is expected to come from; Unknown is the default value.
    /// </summary>
    public enum ExpectedSource { Unknown, Input,Other, Output, Choice }
}
