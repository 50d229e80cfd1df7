/*
 * A node whose text property reads and writes its own title field instead of the base one.
 */
using System.Drawing.Drawing2D;

namespace Evdavik.Graph
{
	public class PreviewNodeObj : NodeObj
	{
		#region Member
		protected string m_title;
        public override string text { get { return m_title; } set { m_title = value; } }
		#endregion Member
		#region Constructors
        public PreviewNodeObj():base()
        {

        }
		#endregion Constructors 
	}
}
