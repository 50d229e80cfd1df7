using System.Collections.Generic;
using System.Diagnostics;

namespace Evdavik.Documents
{
    /// <summary>
    /// A group where member can be added to deliver varios forms of a document
    /// </summary>
    public interface IMergeItem
    {
        /// <summary>
        /// the group ID
        /// </summary>
        string MergeID { get; }

        /// <summary>
        /// optional id of a parent group
        /// </summary>
        string ParentID { get; }

        /// <summary>
        /// the group name
        /// </summary>
        string Label { get; }

    }
    /// <summary>
    /// defins a special output like word merge ore page export
    /// </summary>
    [DebuggerDisplay("MergerGroup {MergeID} {Label}")]
    public class MergerGroup : IMergeItem
    {
        /// <summary>
        /// Private so that groups are only made through Register, which keeps one instance per ID.
        /// </summary>
        private MergerGroup(string iD, string Label, string parentID = null) { MergeID = iD; this.Label = Label; ParentID = parentID; }

        /// <summary>
        /// the id of the group
        /// </summary>
        public string MergeID { get; }

        /// <summary>
        /// the parent id
        /// </summary>
        public string ParentID { get; }

        /// <summary>
        ///  the name of the group
        /// </summary>
        public string Label { get; }

        /// <summary>
        /// A static registry shared across the process. The plain Dictionary has no locking, so
        /// concurrent Register calls are not synchronized.
        /// </summary>
        private static Dictionary<string, MergerGroup> instances = new Dictionary<string, MergerGroup>();

        /// <summary>
        /// registers a group
        /// </summary>
        /// <param name="iD"></param>
        /// <param name="Label"></param>
        /// <param name="parentID"></param>
        /// <returns></returns>
        public static MergerGroup Register(string iD, string Label, string parentID = null)
        {
            if (instances.TryGetValue(iD, out var m))
            {
                return m;
            }
            else
            {
                m = new MergerGroup(iD, Label, parentID);
                instances.Add(iD, m);
                return m;
            }
        }

        /// <summary>
        /// all instances
        /// </summary>
        public static IEnumerable<MergerGroup> Instances => instances.Values;
    }
}
