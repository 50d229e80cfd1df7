// norlebex.Immo.Properties.Resources (absent): the XML texts of the model editor's template (styles, data
// properties, species, tools) and the first-name list of the namer, kept as files under Resources/ and
// embedded as "norlebex.Immo.Resources.<name>.xml"; the edit button image is drawn.
using System.Drawing;
using System.IO;

namespace norlebex.Immo.Properties
{
  internal static class Resources
  {
    static string Text(string name)
    {
      using (var s = typeof(Resources).Assembly.GetManifestResourceStream("norlebex.Immo.Resources." + name + ".xml"))
      using (var r = new StreamReader(s))
        return r.ReadToEnd();
    }
    internal static string styles => Text("styles");
    internal static string dataconfig => Text("dataconfig");
    internal static string species => Text("species");
    internal static string tools => Text("tools");
    internal static string vornamen_TOP500_2009 => Text("vornamen_TOP500_2009");

    /// <summary>The edit button's image: three dots.</summary>
    internal static Bitmap toolEdit
    {
      get
      {
        var b = new Bitmap(16, 16);
        using (var g = Graphics.FromImage(b))
          for (int i = 0; i < 3; i++) g.FillRectangle(Brushes.Black, 2 + 5 * i, 11, 2, 2);
        return b;
      }
    }
  }
}
