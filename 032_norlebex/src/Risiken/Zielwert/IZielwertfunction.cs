/*
 * Declares how a target value can be violated, the direction of change (rising, flat, falling or
 * indeterminate), and an interface that evaluates an element and classifies the increases along an
 * array.
 */
using Evdavik;
using Evdavik.Sim;
using Evdavik.Framework;
using Evdavik.Framework.Simulation;
//using Evdavik.Framework.Tools;
//using Evdavik.Framework.Simulation.Results;
using Evdavik.Documents;
//using Evdavik.Framework.Components;

namespace norlebex.Risiken.Zielwert
{
    public enum Zielverletzung
    {
        Distance,
        More,
        Less
    }

    public enum Increase { Raising, Flat, Falling, Indeterminate}

    public interface IZielwertfunction
    {
        string AenderungspositionX { get; }
        void GetFunctionValue(ZElement element);
        Increase[] AnalyseIncrease(ZArray array);
    }
}
