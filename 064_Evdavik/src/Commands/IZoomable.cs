#pragma warning disable 1591
namespace Evdavik.Commands
{
using System;
using Evdavik;

/// <summary>
/// A zoomable window.
/// </summary>
public interface IZoomable
{
  /// <summary>
  /// Fires if the current zoom level changes.
  /// </summary>
  event EventHandler ZoomChanged;

  /// <summary>
  /// Contains the current zoom level, as a zoom factor; eg 100% is 1.0.
  /// </summary>
  float Zoom { get; set; }

  /// <summary>
  /// Contains the current named or unnamed zoom area, or null for the default.
  /// </summary>
  ZoomArea CurrentArea { get; set; }

  /// <summary>
  /// Zoom to a saved zoom area with the given name.
  /// </summary>
  /// <param name="name">Zoom area name, or null for the normal zoom.
  /// </param>
  void ZoomTo(string name);
  
  /// <summary>
  /// Contains a list of named areas.
  /// </summary>
  NamedAreas NamedAreas { get; set; }
  
  /// <summary>
  /// Adds z to the current set of zoom areas, or replace one with the same name.
  /// </summary>
  /// <param name="z">Object to save.</param>
  void SaveArea(ZoomArea z);
  
  /// <summary>
  /// Gets or sets a ZoomAgent that can be used to refresh the settings used by a client control
  /// following a ZoomChanged event.
  /// </summary>
  ZoomAgent Agent { get; set; }
}
}
