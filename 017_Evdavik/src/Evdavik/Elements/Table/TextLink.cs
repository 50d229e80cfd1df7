/*
 * A string cell that raises the shared static Click event when an already focused cell is clicked.
 */
namespace Evdavik.Elements.Table
{
    public class TextLink : CellEditor
    {
        public delegate void ClickHandler(CellArgs a, int posX, int posY);
        /// <summary>
        /// Static, so one handler list serves every TextLink cell.
        /// </summary>
        public static event TextLink.ClickHandler Click;

        protected static void OnClick(CellArgs a, int posX, int posY)
        {
            if (Click != null)
                Click(a, posX, posY);
            return;
        }

        public TextLink()
            : base(typeof(string))
        {
        }

        public override bool OnLButtonDown(CellArgs a, int posX, int posY, bool justfocused)
        {
            if ((a.state & CellState.focused) != 0
                && !justfocused)
                OnClick(a, posX, posY);
            // Always false, so the click is never reported as handled.
            return false;
        }


    }
}
