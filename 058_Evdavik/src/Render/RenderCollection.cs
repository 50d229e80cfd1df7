/*
 * Holds the RenderInfo list together with the rendering target rel and a pre-render hook. The
 * count constructor adds count null slots so indexes 0 to count-1 can be assigned; a negative
 * count throws from the List constructor.
 */
using System.Collections.Generic;

namespace Evdavik.Render
{
    public sealed class RenderCollection
    {
        internal IRendering rel;
        public IPreRender pre;
        internal List<RenderInfo> data;
        public static bool isdemoversion = false;

        public RenderCollection(int count, IRendering rel)
        {
            data = new List<RenderInfo>(count);
            int num = checked(count - 1);
            for (int index = 0; index <= num; ++index)
                data.Add(null);
            this.rel = rel;
        }

        public RenderCollection(RenderInfo[] items, IRendering rel)
        {
            data = new List<RenderInfo>(items);
            this.rel = rel;
        }
    }
}
