using System.Collections.Generic;

namespace norlebex.Risiken
{
    /// <summary>One tab over the pages of a risk: its caption and the link (node path) it opens.</summary>
    public class TabItem
    {
        public TabItem(string text, string data) { Text = text; Data = data; }
        public string Text { get; }
        public string Data { get; }
        public override string ToString() => Text;
    }

    /// <summary>The tabs shown above a risk's pages; a click on one raises TabItemClick.</summary>
    public class TabItems : List<TabItem>
    {
        public event TabItemClickHandler TabItemClick;
        public void OnTabItemClick(TabItem item) => TabItemClick?.Invoke(item);
    }
}

namespace norlebex.Risiken.Forms
{
    /// <summary>Entry of the risk-field drop-down: the field id and its label.</summary>
    public class FeldItem
    {
        public string key { get; set; }
        public string label { get; set; }
        public override string ToString() => label;
    }
}
