/*
 * Registry of DistributionFactory objects, listed together or looked up by name through Get or
 * GetSafe.
 */
using System;
using System.Collections.Generic;

namespace Evdavik.Distribution
{
    public interface IDistributions
    {
        ICollection<DistributionFactory> Registered { get; }

        DistributionFactory Get(String name);

        DistributionFactory GetSafe(String name);
    }
}
