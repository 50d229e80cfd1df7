/*
 * Builds a fixed toolbar of seventeen image-only buttons for aligning, resizing, spacing and
 * centering objects, split into six groups by five separators. The constructor creates every item,
 * adds them to the strip in display order and then sets each button's picture, size and fallback
 * text. SetCommands then attaches each button to a named command in a CommandAgent, and Localize
 * sets each button's tooltip from a string table by key. The button objects made in the
 * constructor are the ones both later methods use, so the constructor must have run first.
 */
using Evdavik.Commands;
using Evdavik.GlobalRes;
using System.Drawing;
using System.Windows.Forms;

namespace Evdavik.Graph
{
  /// <summary>
  /// A ToolStrip that owns its buttons, so it can be placed on a form as one unit and later wired
  /// to commands and localized strings.
  /// </summary>
  public class AlignToolBar : System.Windows.Forms.ToolStrip
  {
    /// <summary>
    /// The six edge and center alignment buttons; in the strip, the four edge buttons come before
    /// the first separator and the two center buttons after it.
    /// </summary>
    private ToolStripButton toolAlignLeft;
    private ToolStripButton toolAlignRight;
    private ToolStripButton toolAlignTop;
    private ToolStripButton toolAlignBottom;
    private ToolStripButton toolAlignCenter;
    private ToolStripButton toolAlignMiddle;
    /// <summary>
    /// The five separators only split the strip into groups; none of them is registered with a
    /// command or localized.
    /// </summary>
    private ToolStripSeparator toolStripSeparator10;
    private ToolStripSeparator toolStripSeparator11;
    /// <summary>
    /// Same-width, same-height and same-size buttons; SetCommands registers height before width,
    /// but their display order comes from the Items list below.
    /// </summary>
    private ToolStripButton toolMakeSameWidth;
    private ToolStripButton toolMakeSameHeight;
    private ToolStripButton toolMakeSameSize;
    private ToolStripSeparator toolStripSeparator12;
    /// <summary>
    /// Horizontal spacing group: equal, less and more, shown in that order.
    /// </summary>
    private ToolStripButton toolHSpacingEqual;
    private ToolStripButton toolHSpacingLess;
    private ToolStripButton toolHSpacingMore;
    private ToolStripSeparator toolStripSeparator13;
    /// <summary>
    /// Vertical spacing group, mirroring the horizontal group.
    /// </summary>
    private ToolStripButton toolVSpacingEqual;
    private ToolStripButton toolVSpacingLess;
    private ToolStripButton toolVSpacingMore;
    private ToolStripSeparator toolStripSeparator14;
    /// <summary>
    /// Center-in-parent buttons, shown last on the strip.
    /// </summary>
    private ToolStripButton toolHCenter;
    private ToolStripButton toolVCenter;

    /// <summary>
    /// Every item is created first, before the AddRange below and before the per-item property
    /// blocks, so all references are non-null when the strip and the later methods use them.
    /// </summary>
    public AlignToolBar()
    {
      this.toolAlignLeft = new ToolStripButton();
      this.toolAlignRight = new ToolStripButton();
      this.toolAlignTop = new ToolStripButton();
      this.toolAlignBottom = new ToolStripButton();
      // The order of creation here does not affect layout; only the order of the array passed to
      // Items.AddRange decides the display order.
      this.toolStripSeparator10 = new ToolStripSeparator();
      this.toolAlignCenter = new ToolStripButton();
      this.toolAlignMiddle = new ToolStripButton();
      this.toolStripSeparator11 = new ToolStripSeparator();
      this.toolMakeSameWidth = new ToolStripButton();
      this.toolMakeSameHeight = new ToolStripButton();
      this.toolMakeSameSize = new ToolStripButton();
      this.toolStripSeparator12 = new ToolStripSeparator();
      this.toolHSpacingEqual = new ToolStripButton();
      this.toolHSpacingLess = new ToolStripButton();
      this.toolHSpacingMore = new ToolStripButton();
      this.toolStripSeparator13 = new ToolStripSeparator();
      this.toolVSpacingEqual = new ToolStripButton();
      this.toolVSpacingLess = new ToolStripButton();
      this.toolVSpacingMore = new ToolStripButton();
      this.toolStripSeparator14 = new ToolStripSeparator();
      this.toolHCenter = new ToolStripButton();
      this.toolVCenter = new ToolStripButton();
      //
      //toolStripAlign
      //

      this.Dock = DockStyle.None;
      // This array fixes the left-to-right order: four edge aligns, separator, two center aligns,
      // separator, three same-size buttons, separator, three horizontal spacing, separator, three
      // vertical spacing, separator, two center-in-parent buttons.
      this.Items.AddRange(new ToolStripItem[] {
            this.toolAlignLeft,
            this.toolAlignRight,
            this.toolAlignTop,
            this.toolAlignBottom,
            this.toolStripSeparator10,
            this.toolAlignCenter,
            this.toolAlignMiddle,
            this.toolStripSeparator11,
            this.toolMakeSameWidth,
            this.toolMakeSameHeight,
            this.toolMakeSameSize,
            this.toolStripSeparator12,
            this.toolHSpacingEqual,
            this.toolHSpacingLess,
            this.toolHSpacingMore,
            this.toolStripSeparator13,
            this.toolVSpacingEqual,
            this.toolVSpacingLess,
            this.toolVSpacingMore,
            this.toolStripSeparator14,
            this.toolHCenter,
            this.toolVCenter});
      // Places the strip three pixels in from the left and at the top of its container.
      this.Location = new Point(3, 0);
      this.Name = "toolStripAlign";
      // The item widths add up to 17 buttons × 23 plus 5 separators × 6, that is 391 + 30 = 421
      // pixels, which fits inside the 433-pixel width set here; the 25-pixel height matches the
      // separators' height.
      this.Size = new Size(433, 25);
      // Fixes this strip's place in its container's tab order.
      this.TabIndex = 2;

      //
      // toolAlignLeft
      //
      this.toolAlignLeft.DisplayStyle = ToolStripItemDisplayStyle.Image;
      // The picture comes from the Graph project's embedded resources by a generated property;
      // this one has no (Image) cast, unlike the rest, but is assigned the same way.
      this.toolAlignLeft.Image = Graph.Properties.Resources.AlignObjectsLeftHS;
      // ImageScaling.None draws the resource image at its own pixel size instead of stretching it
      // to the strip's image-scaling size.
      this.toolAlignLeft.ImageScaling = ToolStripItemImageScaling.None;
      // Pixels of pure magenta in the bitmap are drawn as transparent, so the icon's background
      // does not show on the strip.
      this.toolAlignLeft.ImageTransparentColor = System.Drawing.Color.Magenta;
      this.toolAlignLeft.Name = "toolAlignLeft";
      // 23×22 is the button size used on every button here; the strip is 25 high, leaving room for
      // the separators' full 25-pixel height.
      this.toolAlignLeft.Size = new Size(23, 22);
      // With DisplayStyle.Image the Text is not drawn on the button face; Localize sets
      // ToolTipText separately by key, so changing this text does not change the localized
      // tooltip.
      this.toolAlignLeft.Text = "Am linken Rand ausrichten";
      //
      // toolAlignRight
      //
      this.toolAlignRight.DisplayStyle = ToolStripItemDisplayStyle.Image;
      this.toolAlignRight.Image = (Image)(Graph.Properties.Resources.AlignObjectsRightHS);
      this.toolAlignRight.ImageScaling = ToolStripItemImageScaling.None;
      this.toolAlignRight.ImageTransparentColor = System.Drawing.Color.Magenta;
      this.toolAlignRight.Name = "toolAlignRight";
      this.toolAlignRight.Size = new Size(23, 22);
      this.toolAlignRight.Text = "Am rechten Rand ausrichten";
      //
      // toolAlignTop
      //
      this.toolAlignTop.DisplayStyle = ToolStripItemDisplayStyle.Image;
      this.toolAlignTop.Image = (Image)(Graph.Properties.Resources.AlignObjectsTopHS);
      this.toolAlignTop.ImageScaling = ToolStripItemImageScaling.None;
      this.toolAlignTop.ImageTransparentColor = System.Drawing.Color.Magenta;
      this.toolAlignTop.Name = "toolAlignTop";
      this.toolAlignTop.Size = new Size(23, 22);
      this.toolAlignTop.Text = "Am oberen Rand ausrichten";
      //
      // toolAlignBottom
      //
      this.toolAlignBottom.DisplayStyle = ToolStripItemDisplayStyle.Image;
      this.toolAlignBottom.Image = (Image)(Graph.Properties.Resources.AlignObjectsBottomHS);
      this.toolAlignBottom.ImageScaling = ToolStripItemImageScaling.None;
      this.toolAlignBottom.ImageTransparentColor = System.Drawing.Color.Magenta;
      this.toolAlignBottom.Name = "toolAlignBottom";
      this.toolAlignBottom.Size = new Size(23, 22);
      this.toolAlignBottom.Text = "Am unteren Rand ausrichten";
      //
      // toolStripSeparator10
      //
      this.toolStripSeparator10.Name = "toolStripSeparator10";
      // Each separator is 6 wide and as tall as the strip, matching the 5 × 6 share of the width
      // sum above.
      this.toolStripSeparator10.Size = new Size(6, 25);
      //
      // toolAlignCenter
      //
      this.toolAlignCenter.DisplayStyle = ToolStripItemDisplayStyle.Image;
      // The button named for "Center" shows the horizontally centered image and is tied to the
      // AlignObjectsCenter command in SetCommands; the "Middle" button below pairs the vertically
      // centered image with AlignObjectsMiddle.
      this.toolAlignCenter.Image = (Image)(Graph.Properties.Resources.AlignObjectsCenteredHorizontalHS);
      this.toolAlignCenter.ImageScaling = ToolStripItemImageScaling.None;
      this.toolAlignCenter.ImageTransparentColor = System.Drawing.Color.Magenta;
      this.toolAlignCenter.Name = "toolAlignCenter";
      this.toolAlignCenter.Size = new Size(23, 22);
      this.toolAlignCenter.Text = "Vertikal zentriert ausrichten";
      //
      // toolAlignMiddle
      //
      this.toolAlignMiddle.DisplayStyle = ToolStripItemDisplayStyle.Image;
      this.toolAlignMiddle.Image = (Image)(Graph.Properties.Resources.AlignObjectsCenteredVerticalHS);
      this.toolAlignMiddle.ImageScaling = ToolStripItemImageScaling.None;
      this.toolAlignMiddle.ImageTransparentColor = System.Drawing.Color.Magenta;
      this.toolAlignMiddle.Name = "toolAlignMiddle";
      this.toolAlignMiddle.Size = new Size(23, 22);
      this.toolAlignMiddle.Text = "Horizontal Zentriert ausrichten";
      //
      // toolStripSeparator11
      //
      this.toolStripSeparator11.Name = "toolStripSeparator11";
      this.toolStripSeparator11.Size = new Size(6, 25);
      //
      // toolMakeSameWidth
      //
      this.toolMakeSameWidth.DisplayStyle = ToolStripItemDisplayStyle.Image;
      // The same-size group uses resources whose names match the command keys used in SetCommands.
      this.toolMakeSameWidth.Image = (Image)(Graph.Properties.Resources.MakeSameWidth);
      this.toolMakeSameWidth.ImageScaling = ToolStripItemImageScaling.None;
      this.toolMakeSameWidth.ImageTransparentColor = System.Drawing.Color.Magenta;
      this.toolMakeSameWidth.Name = "toolMakeSameWidth";
      this.toolMakeSameWidth.Size = new Size(23, 22);
      this.toolMakeSameWidth.Text = "Gleiche Breite";
      //
      // toolMakeSameHeight
      //
      this.toolMakeSameHeight.DisplayStyle = ToolStripItemDisplayStyle.Image;
      this.toolMakeSameHeight.Image = (Image)(Graph.Properties.Resources.MakeSameHeight);
      this.toolMakeSameHeight.ImageScaling = ToolStripItemImageScaling.None;
      this.toolMakeSameHeight.ImageTransparentColor = System.Drawing.Color.Magenta;
      this.toolMakeSameHeight.Name = "toolMakeSameHeight";
      this.toolMakeSameHeight.Size = new Size(23, 22);
      this.toolMakeSameHeight.Text = "Gleiche Höhe";
      //
      // toolMakeSameSize
      //
      this.toolMakeSameSize.DisplayStyle = ToolStripItemDisplayStyle.Image;
      this.toolMakeSameSize.Image = (Image)(Graph.Properties.Resources.MakeSameSize);
      this.toolMakeSameSize.ImageScaling = ToolStripItemImageScaling.None;
      this.toolMakeSameSize.ImageTransparentColor = System.Drawing.Color.Magenta;
      this.toolMakeSameSize.Name = "toolMakeSameSize";
      this.toolMakeSameSize.Size = new Size(23, 22);
      this.toolMakeSameSize.Text = "Gleiche Größe";
      //
      // toolStripSeparator12
      //
      this.toolStripSeparator12.Name = "toolStripSeparator12";
      this.toolStripSeparator12.Size = new Size(6, 25);
      //
      // toolHSpacingEqual
      //
      this.toolHSpacingEqual.DisplayStyle = ToolStripItemDisplayStyle.Image;
      // The spacing buttons for "equal", "less" and "more" are tied in SetCommands to
      // HorizontalSpacingEqual, HorizontalSpacingLess and HorizontalSpacingMore.
      this.toolHSpacingEqual.Image = (Image)(Graph.Properties.Resources.HorizontalSpacingEqual);
      this.toolHSpacingEqual.ImageScaling = ToolStripItemImageScaling.None;
      this.toolHSpacingEqual.ImageTransparentColor = System.Drawing.Color.Magenta;
      this.toolHSpacingEqual.Name = "toolHSpacingEqual";
      this.toolHSpacingEqual.Size = new Size(23, 22);
      this.toolHSpacingEqual.Text = "Gleicher horizontaler Abstand";
      //
      // toolHSpacingLess
      //
      this.toolHSpacingLess.DisplayStyle = ToolStripItemDisplayStyle.Image;
      this.toolHSpacingLess.Image = (Image)(Graph.Properties.Resources.HorizontalSpacingLess);
      this.toolHSpacingLess.ImageScaling = ToolStripItemImageScaling.None;
      this.toolHSpacingLess.ImageTransparentColor = System.Drawing.Color.Magenta;
      this.toolHSpacingLess.Name = "toolHSpacingLess";
      this.toolHSpacingLess.Size = new Size(23, 22);
      this.toolHSpacingLess.Text = "Weniger horizontaler Abstand";
      //
      // toolHSpacingMore
      //
      this.toolHSpacingMore.DisplayStyle = ToolStripItemDisplayStyle.Image;
      this.toolHSpacingMore.Image = (Image)(Graph.Properties.Resources.HorizontalSpacingMore);
      this.toolHSpacingMore.ImageScaling = ToolStripItemImageScaling.None;
      this.toolHSpacingMore.ImageTransparentColor = System.Drawing.Color.Magenta;
      this.toolHSpacingMore.Name = "toolHSpacingMore";
      this.toolHSpacingMore.Size = new Size(23, 22);
      this.toolHSpacingMore.Text = "Mehr horizontaler Abstand";
      //
      // toolStripSeparator13
      //
      this.toolStripSeparator13.Name = "toolStripSeparator13";
      this.toolStripSeparator13.Size = new Size(6, 25);
      //
      // toolVSpacingEqual
      //
      this.toolVSpacingEqual.DisplayStyle = ToolStripItemDisplayStyle.Image;
      // The vertical spacing buttons follow the same pattern and are tied to the Vertical* command
      // keys.
      this.toolVSpacingEqual.Image = (Image)(Graph.Properties.Resources.VerticalSpacingEqual);
      this.toolVSpacingEqual.ImageScaling = ToolStripItemImageScaling.None;
      this.toolVSpacingEqual.ImageTransparentColor = System.Drawing.Color.Magenta;
      this.toolVSpacingEqual.Name = "toolVSpacingEqual";
      this.toolVSpacingEqual.Size = new Size(23, 22);
      this.toolVSpacingEqual.Text = "Gleicher vertikaler Abstand";
      //
      // toolVSpacingLess
      //
      this.toolVSpacingLess.DisplayStyle = ToolStripItemDisplayStyle.Image;
      this.toolVSpacingLess.Image = (Image)(Graph.Properties.Resources.VerticalSpacingLess);
      this.toolVSpacingLess.ImageScaling = ToolStripItemImageScaling.None;
      this.toolVSpacingLess.ImageTransparentColor = System.Drawing.Color.Magenta;
      this.toolVSpacingLess.Name = "toolVSpacingLess";
      this.toolVSpacingLess.Size = new Size(23, 22);
      this.toolVSpacingLess.Text = "Weniger vertikaler Abstand";
      //
      // toolVSpacingMore
      //
      this.toolVSpacingMore.DisplayStyle = ToolStripItemDisplayStyle.Image;
      this.toolVSpacingMore.Image = (Image)(Graph.Properties.Resources.VerticalSpacingMore);
      this.toolVSpacingMore.ImageScaling = ToolStripItemImageScaling.None;
      this.toolVSpacingMore.ImageTransparentColor = System.Drawing.Color.Magenta;
      this.toolVSpacingMore.Name = "toolVSpacingMore";
      this.toolVSpacingMore.Size = new Size(23, 22);
      this.toolVSpacingMore.Text = "Mehr vertikaler Abstand";
      //
      // toolStripSeparator14
      //
      this.toolStripSeparator14.Name = "toolStripSeparator14";
      this.toolStripSeparator14.Size = new Size(6, 25);
      //
      // toolHCenter
      //
      this.toolHCenter.DisplayStyle = ToolStripItemDisplayStyle.Image;
      // The two center-in-parent buttons are tied to CenterObjectsHorz and CenterObjectsVert in
      // SetCommands.
      this.toolHCenter.Image = (Image)(Graph.Properties.Resources.CenterHorizontal);
      this.toolHCenter.ImageScaling = ToolStripItemImageScaling.None;
      this.toolHCenter.ImageTransparentColor = System.Drawing.Color.Magenta;
      this.toolHCenter.Name = "toolHCenter";
      this.toolHCenter.Size = new Size(23, 22);
      this.toolHCenter.Text = "Im übergeordneten Element horizontal zentrieren";
      // This block sets up toolVCenter, the last button on the strip, with the same settings as
      // toolHCenter.
      this.toolVCenter.DisplayStyle = ToolStripItemDisplayStyle.Image;
      this.toolVCenter.Image = (Image)(Graph.Properties.Resources.CenterVertical);
      this.toolVCenter.ImageScaling = ToolStripItemImageScaling.None;
      this.toolVCenter.ImageTransparentColor = System.Drawing.Color.Magenta;
      this.toolVCenter.Name = "toolVCenter";
      this.toolVCenter.Size = new Size(23, 22);
      this.toolVCenter.Text = "Im übergeordneten Element vertical zentrieren";
    }

    /// <summary>
    /// Each button is passed to AddItem on the command found under its key, so the command and not
    /// this class decides what a click does. The separators are not registered. The keys must match
    /// the names the CommandAgent knows; the registration order here has no effect on the strip's
    /// layout.
    /// </summary>
    public void SetCommands(CommandAgent cmd)
    {
      // One line per button; a new button needs a line here, or it will not be tied to any
      // command.
      cmd["AlignObjectsLeft"].AddItem(this.toolAlignLeft);
      cmd["AlignObjectsRight"].AddItem(this.toolAlignRight);
      cmd["AlignObjectsTop"].AddItem(this.toolAlignTop);
      cmd["AlignObjectsBottom"].AddItem(this.toolAlignBottom);
      cmd["AlignObjectsCenter"].AddItem(this.toolAlignCenter);
      cmd["AlignObjectsMiddle"].AddItem(this.toolAlignMiddle);
      cmd["MakeSameHeight"].AddItem(this.toolMakeSameHeight);
      cmd["MakeSameWidth"].AddItem(this.toolMakeSameWidth);
      cmd["MakeSameSize"].AddItem(this.toolMakeSameSize);
      cmd["HorizontalSpacingEqual"].AddItem(this.toolHSpacingEqual);
      cmd["HorizontalSpacingMore"].AddItem(this.toolHSpacingMore);
      cmd["HorizontalSpacingLess"].AddItem(this.toolHSpacingLess);
      cmd["VerticalSpacingEqual"].AddItem(this.toolVSpacingEqual);
      cmd["VerticalSpacingMore"].AddItem(this.toolVSpacingMore);
      cmd["VerticalSpacingLess"].AddItem(this.toolVSpacingLess);
      // The center-in-parent keys use the Horz and Vert suffixes rather than the H and V prefixes
      // used in the field names.
      cmd["CenterObjectsHorz"].AddItem(this.toolHCenter);
      cmd["CenterObjectsVert"].AddItem(this.toolVCenter);
    }

    /// <summary>
    /// Sets the tooltip of each of the seventeen buttons from the string table, using the key
    /// "Tool" plus the field's name without its "tool" prefix. Only ToolTipText changes; Text and
    /// the images stay as the constructor set them. It can be called again, for example after the
    /// culture changes, and each call overwrites the earlier tooltips.
    /// </summary>
    public void Localize(LocalizedStrings st)
    {
      // The lines are not in display order, but each button gets exactly one key, so the order of
      // these assignments does not matter.
      this.toolAlignBottom.ToolTipText = st["ToolAlignBottom"];
      this.toolAlignTop.ToolTipText = st["ToolAlignTop"];
      this.toolAlignLeft.ToolTipText = st["ToolAlignLeft"];
      this.toolAlignRight.ToolTipText = st["ToolAlignRight"];
      this.toolAlignCenter.ToolTipText = st["ToolAlignCenter"];
      this.toolAlignMiddle.ToolTipText = st["ToolAlignMiddle"];
      // The key names follow the field names, for example toolHCenter reads "ToolHCenter".
      this.toolHCenter.ToolTipText = st["ToolHCenter"];
      this.toolHSpacingEqual.ToolTipText = st["ToolHSpacingEqual"];
      this.toolHSpacingLess.ToolTipText = st["ToolHSpacingLess"];
      this.toolHSpacingMore.ToolTipText = st["ToolHSpacingMore"];
      this.toolVCenter.ToolTipText = st["ToolVCenter"];
      this.toolVSpacingEqual.ToolTipText = st["ToolVSpacingEqual"];
      this.toolVSpacingLess.ToolTipText = st["ToolVSpacingLess"];
      this.toolVSpacingMore.ToolTipText = st["ToolVSpacingMore"];
      this.toolMakeSameHeight.ToolTipText = st["ToolMakeSameHeight"];
      this.toolMakeSameSize.ToolTipText = st["ToolMakeSameSize"];
      this.toolMakeSameWidth.ToolTipText = st["ToolMakeSameWidth"];
    }
  }
}
