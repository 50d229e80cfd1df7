/*
 * Tests the undo command stack with a property-setting command, and the navigation governor's back
 * and forward history, using a target stub that logs each entry and can refuse to be left.
 */
using System.Collections.Generic;
using Evdavik.Commands.FavHistNav;
using Evdavik.Undo;
using HistNav;
using Xunit;

namespace StratNav.Tests
{
    public class UiNavigationTests
    {
        public class Box { public int Value { get; set; } }

        [Fact]
        public void EditIsUndoneAndRedone()
        {
            var stack = new CommandStack();
            var box = new Box { Value = 1 };
            // Adding the command sets Value to 5; undo restores the old 1 and redo sets 5 again.
            Assert.True(stack.AddCommand("Edit", new ValueCommand<int>(box, "Value", 5, 0)));
            Assert.Equal(5, box.Value);
            Assert.True(stack.Undo());
            Assert.Equal(1, box.Value);
            Assert.True(stack.CanRedo);
            Assert.True(stack.Redo());
            Assert.Equal(5, box.Value);
        }

        [Fact]
        public void NewEditClearsRedo()
        {
            var stack = new CommandStack();
            var box = new Box();
            stack.AddCommand("A", new ValueCommand<int>(box, "Value", 1, 0));
            stack.Undo();
            // A new command after an undo discards the undone one, so redo is no longer possible.
            stack.AddCommand("B", new ValueCommand<int>(box, "Value", 2, 0));
            Assert.False(stack.CanRedo);
        }

        /// <summary>
        /// Navigation target stub whose three names all equal the given name; entering it logs the
        /// name, and the leave field decides CanLeave.
        /// </summary>
        public class Target : INavigateTarget
        {
            public readonly List<string> log;
            public bool leave = true;
            public Target(string name, List<string> log) { ShortName = FullName = NavigationID = name; this.log = log; }
            public bool IsValid() => true;
            public string NavigationID { get; }
            public string ShortName { get; }
            public string FullName { get; }
            public string ImageKey => null;
            public bool CanLeave() => leave;
            public bool CanEnter() => true;
            public void BeforeEnter(NavigationEventArgs args) { }
            public void BeforeLeave(NavigationEventArgs args) { }
            public void AfterEnter(NavigationEventArgs args) => log.Add(ShortName);
            public void AfterLeave(NavigationEventArgs args) { }
        }

        [Fact]
        public void BackAndForwardGoToVisitedNodes()
        {
            var log = new List<string>();
            var gov = new NavigationGovernor();
            Target a = new Target("a", log), b = new Target("b", log), c = new Target("c", log);
            gov.NavigateTo(null, a);
            gov.NavigateTo(null, b);
            gov.NavigateTo(null, c);
            var stack = gov.UndoStack;
            // The backward list is most recent first: from c it holds b, then a.
            Assert.Equal(new[] { "b", "a" }, stack.ShortBackwardList());
            // Step(-2) jumps two entries back to a; Step(1) then moves forward to b, leaving c as
            // the only forward entry.
            Assert.True(stack.Step(-2));
            Assert.Same(a, gov.Current);
            Assert.True(stack.Step(1));
            Assert.Same(b, gov.Current);
            Assert.Equal(new[] { "c" }, stack.ShortForwardList());
            // going somewhere new drops the forward part
            gov.NavigateTo(null, a);
            Assert.False(stack.CanForward);
        }

        [Fact]
        public void TargetThatRefusesToBeLeftStopsBackStep()
        {
            var log = new List<string>();
            var gov = new NavigationGovernor();
            Target a = new Target("a", log), b = new Target("b", log);
            gov.NavigateTo(null, a);
            gov.NavigateTo(null, b);
            b.leave = false;
            // b refuses to be left, so the back step fails and b stays current.
            Assert.False(gov.UndoStack.Step(-1));
            Assert.Same(b, gov.Current);
        }
    }
}
