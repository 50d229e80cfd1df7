/*
 * A chart definition holding only a public name, assignable directly or through the constructor.
 */
namespace teldarel.data
{
    /// <summary>
    /// 統計グラフの定義
    /// </summary>
    public class TrendChartDefinition
    {
        /// <summary>
        /// 名前
        /// </summary>
        public string name;

        /// <summary>
        /// Leaves name null.
        /// </summary>
        public TrendChartDefinition() { }

        public TrendChartDefinition(string name) { 
            this.name = name;
        }
    }
}
