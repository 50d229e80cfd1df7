/*
 * Graph control that routes the main command agent's alignment, same-size and spacing commands to
 * its own methods. Handlers are assigned at construction and again each time the control is
 * entered, so the control entered most recently receives these commands. On disposal it clears
 * only the handlers whose delegate target is this instance. CreateControlArgs is event data
 * carrying a created control.
 */
using Evdavik;
using Evdavik.Commands;
using Evdavik.Graph;
using System;
using System.Windows.Forms;

namespace norlebex.Immo
{
  public class ImmoGraphControl : GraphControl
  {

    public ImmoGraphControl()
    {
      AddHandler();
      Enter += (s, e) => AddHandler();
      Disposed += (s, e) => RemoveHandler();
    }

    private void RemoveHandler()
    {
      var commandAgent = CommandAgent.Main;
      // This name list must match the commands assigned in AddHandler, or a disposed control would
      // stay registered for the missing ones.
      foreach (var name in new[] {
        "AlignObjectsLeft", "AlignObjectsRight", "AlignObjectsTop", "AlignObjectsBottom",
        "AlignObjectsCenter", "AlignObjectsMiddle", "MakeSameHeight", "MakeSameWidth", "MakeSameSize",
        "HorizontalSpacingEqual", "HorizontalSpacingMore", "HorizontalSpacingLess",
        "VerticalSpacingEqual", "VerticalSpacingMore", "VerticalSpacingLess" })
      {
        // The Target check keeps a disposing control from removing handlers that another control
        // registered after it.
        if (commandAgent[name].Handler != null && commandAgent[name].Handler.Target == this)
          commandAgent[name].Handler = null;
      }
    }

    private void AddHandler()
    {
      var commandAgent = CommandAgent.Main;

      // Each assignment replaces the previous handler, so the last control to call AddHandler
      // wins.
      commandAgent["AlignObjectsLeft"].Handler = AlignObjectsLeft;
      commandAgent["AlignObjectsRight"].Handler = AlignObjectsRight;
      commandAgent["AlignObjectsTop"].Handler = AlignObjectsTop;
      commandAgent["AlignObjectsBottom"].Handler = AlignObjectsBottom;
      commandAgent["AlignObjectsCenter"].Handler = AlignObjectsCenter;
      commandAgent["AlignObjectsMiddle"].Handler = AlignObjectsMiddle;

      commandAgent["MakeSameHeight"].Handler = MakeSameHeight;
      commandAgent["MakeSameWidth"].Handler = MakeSameWidth;
      commandAgent["MakeSameSize"].Handler = MakeSameSize;

      commandAgent["HorizontalSpacingEqual"].Handler = MakeHSpacingEqual;
      commandAgent["HorizontalSpacingMore"].Handler = MakeHSpacingMore;
      commandAgent["HorizontalSpacingLess"].Handler = MakeHSpacingLess;

      commandAgent["VerticalSpacingEqual"].Handler = MakeVSpacingEqual;
      commandAgent["VerticalSpacingMore"].Handler = MakeVSpacingMore;
      commandAgent["VerticalSpacingLess"].Handler = MakeVSpacingLess;

    }
  }

  public class CreateControlArgs : EventArgs
  {
    public Control CreatedControl;
  }
}
