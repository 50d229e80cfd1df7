using System.Collections.Generic;
using System.Windows.Forms;
using System.Drawing;
using System.Windows.Forms.Design;

namespace Evdavik.StyleEditor
{
    class FontNameBox : PaintedListBox
    {
        /// <summary>
        /// Static, so every box shares one recent list.
        /// </summary>
        public static List<PaintFont> m_Favourites;
        public static int m_maxfavourites = 5;
        private int m_ShownFavourites;

        static FontNameBox()
        {
            m_Favourites = new List<PaintFont>();
            m_Favourites.Add(new PaintFont("Arial"));
            m_Favourites.Add(new PaintFont("Times New Roman"));
            PaintFont pf = new PaintFont("Courier New");
            pf.UnderlineItem = true;
            m_Favourites.Add(pf);
        }
        public FontNameBox()
        {
            Items.Add(new PaintFont(null));
            Items.AddRange(m_Favourites.ToArray());
            m_ShownFavourites = m_Favourites.Count;
            FontFamily[] fonts = FontFamily.Families;
            foreach (FontFamily fontfamily in fonts)
            {// add only those fonts which have regular style available
                if (fontfamily.IsStyleAvailable(FontStyle.Regular))
                {
                    Items.Add(new PaintFont(fontfamily.Name));
                }
            }
            DropDownWidth = 300;
            PropertyName = "FontName";
        }
        protected void RemoveAllFavourites()
        {
            for (int i = 0; i < m_ShownFavourites; i++)
            {
                // Index 0 holds the blank entry and the recent fonts fill the slots right after
                // it, so removing at index 1 once per shown favourite strips exactly that block.
                Items.RemoveAt(1);
            };
        }
        protected void AddAllFavourites()
        {
            // Inserting at index 1 in reverse order leaves the list order unchanged in the box;
            // the last favourite is underlined to mark where installed fonts begin.
            for (int i = m_Favourites.Count - 1; i >= 0; i--)
            {
                m_Favourites[i].UnderlineItem = i == m_Favourites.Count - 1;
                Items.Insert(1, m_Favourites[i]);
            }
            m_ShownFavourites = m_Favourites.Count;
        }
        public void AddFavourite(string fontfamilyname)
        {
            if (string.IsNullOrEmpty(fontfamilyname)) 
                return;

            foreach (PaintFont fav in m_Favourites)
            {
                // A font already in the list returns early, so no duplicate is added and the order
                // stays as it is.
                if ((string)fav.Value == fontfamilyname)
                    return;
            }
            // The old block must leave the box before m_Favourites changes; RemoveAllFavourites
            // uses the count this box shows.
            RemoveAllFavourites();
            while (m_Favourites.Count >= m_maxfavourites)
            {// remove last
                m_Favourites.RemoveAt(m_Favourites.Count - 1); 
            }
            m_Favourites.Insert(0, new PaintFont(fontfamilyname));
            AddAllFavourites();
        }
        public override object PaintedSelectedValue
        {
            get
            {
                return base.PaintedSelectedValue;
            }
            set
            {
                base.PaintedSelectedValue = value;
            }
        }
    }
}
