/*
 * Line-end cap choices: a plain end, or small or big arrows, open or filled.
 */
namespace Evdavik.StyleEditor
{
    public enum CustomLineCaps
    {
        Solid = 0, SmallArrow = 1, BigArrow = 2, SmallArrowFilled = 3, BigArrowFilled = 4,
    }
}
