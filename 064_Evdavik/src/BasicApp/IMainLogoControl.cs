using Evdavik;
using Evdavik.Documents;
using System.Windows.Forms;
using System.Drawing;

namespace Evdavik.BasicApp
{
  /// <summary>
  /// Defines a programmatic interface to a splash screen logo control,
  /// to allow the theme to be changed.
  /// </summary>
  public interface IMainLogoControl
  {
    /// <summary>
    /// Set the theme colours etc on a logo control.
    /// </summary>
    /// <param name="backgroundColor">The background colour to fill the control with.</param>
    /// <param name="textColor">The default text colour.</param>
    /// <param name="textFontName">The name of a font for the display text; if null the default font is used.</param>
    /// <param name="splashLogoCentered">Whether to place the splash image at the centre or top left.</param>
    void SetTheme(Color backgroundColor, Color textColor, string textFontName, bool splashLogoCentered);
  }
}
