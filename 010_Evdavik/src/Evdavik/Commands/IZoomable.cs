/*
 * Contract a view implements so ZoomAgent can read and set its zoom, jump to and save named areas,
 * and follow zoom changes.
 */
using System;

namespace Evdavik.Commands
{
    /// <summary>
    /// For use with default zooming
    /// </summary>
    public interface IZoomable
    {
        event EventHandler ZoomChanged;

        float Zoom { get;set;}
        ZoomArea CurrentArea { get;set;}

        void ZoomTo(string name);
        NamedAreas NamedAreas { get;set;}
        void SaveArea(ZoomArea z);

        ZoomAgent Agent { get;set;}
    }
}
