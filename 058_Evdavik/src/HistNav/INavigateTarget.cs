/*
 * Contracts for the targets that navigation moves between, with veto checks and before and after
 * callbacks for entering and leaving that receive the governor's event args. Also contracts for
 * resolvers that find a target by name or list every target.
 */
using System.Collections.Generic;

namespace HistNav
{
    public interface INavigateTarget
    {
        bool IsValid();
        string NavigationID { get; }
        string ShortName { get; }
        string FullName { get; }

        string ImageKey { get; }

        bool CanLeave();
        bool CanEnter();

        void BeforeEnter(Evdavik.Commands.FavHistNav.NavigationEventArgs args);
        void BeforeLeave(Evdavik.Commands.FavHistNav.NavigationEventArgs args);
        void AfterEnter(Evdavik.Commands.FavHistNav.NavigationEventArgs args);
        void AfterLeave(Evdavik.Commands.FavHistNav.NavigationEventArgs args);


       
    }

    public interface INodeResolver
    {
        INavigateTarget ResolveNode(string name);
        IEnumerable<INavigateTarget> EnumerateNodes();
    }



}
