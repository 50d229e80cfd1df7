/*
 * A Switch subclass that adds nothing beyond a public parameterless constructor.
 */
using Evdavik.Services;

namespace Evdavik.AppComposition.Markup
{
	public class AppNodeSwitch : Switch
    {
        public AppNodeSwitch()
        {
        }
    }
}
