using System.Collections.Generic;

namespace HistNav
{
    #region HistNav

    /// <summary>
    /// Represents an object to whom we can travel back and forth by Backward and Forward commands.
    /// </summary>
    public interface INavigateTarget
    {
        /// <summary>
        /// Determines if the object is still valid and exists.
        /// </summary>
        bool IsValid();
        /// <summary>
        /// Do actions necessary to restore the state corresponding to the object.
        /// </summary>
        void NavigateTo();

        /// <summary>
        /// Returns the unique ID of the item, if any, or null.
        /// </summary>
        string NavigationID { get;}

        /// <summary>
        /// Returns the short display name of the target.
        /// </summary>
        string ShortName { get;}

        /// <summary>
        /// Returns the full name of the target.
        /// </summary>
        string FullName { get;}

        /// <summary>
        /// Returns the image key of the target.
        /// </summary>
        string ImageKey { get;}

        /// <summary>
        /// Used for confirmation just before moving to another node.
        /// </summary>
        /// <remarks>
        /// Check if moving away from the object is acceptable.
        /// Invalidated objects are not tested.
        /// </remarks>
        /// <returns>true if it is acceptable to move away from the object.</returns>
        bool CanLeave();

        /// <summary>
        /// Used for confirmation just before moving to this node.
        /// </summary>
        /// <returns>true if it is acceptable to move to the object.</returns>
        bool CanEnter();

        /// <summary>
        /// Called before entering the object.
        /// Here emitted when any attempt is made to arrive at the object and the move is approved by CanEnter.
        /// </summary>
        /// <remarks>
        /// Called before actually navigating to the object, when user has permitted it.
        /// Used as a hook to synchronize the object to its external counterpart.
        /// </remarks>
        void BeforeEnter();

        /// <summary>
        /// Called when actually leaving the object.
        /// Here emitted when any attempt is made to leave the object and the move is approved by CanLeave.
        /// </summary>
        void BeforeLeave();

        /// <summary>
        /// Called after the move to this object completes, pairing with BeforeEnter.
        /// </summary>
        void AfterEnter();
        /// <summary>
        /// Called after the move away from this object completes, pairing with BeforeLeave.
        /// </summary>
        void AfterLeave();
    }

    /// <summary>
    /// Represents an object that can retrieve navigation targets from a name.
    /// </summary>
    public interface INodeResolver
    {
        /// <summary>
        /// Turns a name, such as a NavigationID, back into its target; callers should expect null
        /// when the name no longer resolves.
        /// </summary>
        INavigateTarget ResolveNode(string name);
        /// <summary>
        /// Lists every target this resolver can return, for example to rebuild or check history.
        /// </summary>
        IEnumerable<INavigateTarget> EnumerateNodes();
    }
    #endregion
}
