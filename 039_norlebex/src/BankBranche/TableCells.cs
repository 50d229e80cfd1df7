/*
 * Picture cells that show a 16-pixel checkbox, ticked or not, for the questionnaire printouts.
 * Each constructor draws the box into its own new ARGB bitmap with the Windows Forms checkbox
 * painter, and Create chooses the class from a bool.
 */
using System.Drawing;
using System.Windows.Forms;
using Evdavik.Render;
using Evdavik.Elements.Table;

namespace norlebex.BankBranche
{
  /// <summary>
  /// angekreuzt
  /// </summary>
  public class CheckedCell : PictureCell
  {
    public CheckedCell()
      : base( new Bitmap( 16, 16, System.Drawing.Imaging.PixelFormat.Format32bppArgb ), "checked" )
    {
      System.Drawing.Graphics g = System.Drawing.Graphics.FromImage( image );
      ControlPaint.DrawCheckBox( g, 0, 0, 16, 16, ButtonState.Checked );
      // Releases the drawing surface, while the bitmap stays with the cell.
      g.Dispose();
    }

    static public TableCell Create( bool check )
    {
      // false gives an empty box, and true gives a ticked one.
      if (!check)
        return new UncheckedCell();
      else
        return new CheckedCell();
    }
  }

  /// <summary>
  /// Zelle nicht ausgefüllt
  /// </summary>
  public class UncheckedCell : PictureCell
  {
    public UncheckedCell()
      : base( new Bitmap( 16, 16, System.Drawing.Imaging.PixelFormat.Format32bppArgb ), "unchecked" )
    {
      System.Drawing.Graphics g = System.Drawing.Graphics.FromImage( image );
      // Same 16-pixel box as CheckedCell, drawn in the normal, unticked state.
      ControlPaint.DrawCheckBox( g, 0, 0, 16, 16, ButtonState.Normal );
      g.Dispose();
    }
  }

}
