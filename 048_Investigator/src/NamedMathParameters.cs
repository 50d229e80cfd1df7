/*
 * Maps names to IMath values with case-insensitive keys, so Rate and rate match.
 */
using System;
using System.Collections.Generic;

namespace Investigator
{

    public class NamedMathParameters : Dictionary<string, IMath>
    {

        public NamedMathParameters() : base(StringComparer.InvariantCultureIgnoreCase)
        {

        }
    }
}
