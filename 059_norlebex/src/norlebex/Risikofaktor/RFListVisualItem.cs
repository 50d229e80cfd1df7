/*
 * Defines RFReadOnly, a plain record of texts and images for one risk factor, and a Telerik list
 * view item that displays such records. The item reads the bound row's fields by name through
 * Data. It writes Label and ProzessTypes into its HTML text and places FormulaImage1 and
 * FormulaImage2 in the third and fourth of four child elements. The child elements are built once
 * in CreateChildElements. SynchronizeProperties, which runs later, fills them.
 */
using System;
using System.Drawing;
using System.Linq;

using Evdavik.TimeSeries;

using Telerik.WinControls.UI;
using Telerik.WinControls.Layouts;

namespace norlebex.Risikofaktor
{
    public class RFReadOnly
    {
        public string ID { get; set; }
        public string Label { get; set; }
        public string Group { get; set; }
        public Image FormulaImage1 { get; set; }
        public Image FormulaImage2 { get; set; }
        /// <summary>
        /// Unless ChartImage is set, every instance shares the same static bitmap.
        /// </summary>
        public Image ChartImage { get; set; } = _testimage;

        public string[] ProzessTypes { get; set; }

        /// <summary>
        /// Being static, this bitmap is created before any instance exists, so the ChartImage
        /// initializer above can read it even though it is declared earlier.
        /// </summary>
        public static Image _testimage = new Bitmap(100, 100);
    }

    public class RFListVisualItem : SimpleListViewVisualItem
    {
        LightVisualElement element1;
        LightVisualElement element2;
        LightVisualElement element3;
        LightVisualElement element4;
        StackLayoutPanel layout;

        protected override void SynchronizeProperties()
        {
            base.SynchronizeProperties();
            var control = FindAncestor<RadListViewElement>();
            // Text and images are only set while the item sits inside a RadListViewElement,
            // because the theme comes from that element's control.
            if (control != null)
            {
                var lvelement = control.ElementTree.Control as RadListView;
                var theme = lvelement.ThemeName;

                var color = "#141718";
                // With a dark theme the label is drawn in white, so it stays readable on a dark
                // background.
                if (Telerik.WinControls.TelerikHelper.IsDarkTheme(theme))
                    color = "#FFFFFF";

                // Rows are separated with <br>. A row whose ProzessTypes is null makes string.Join
                // throw.
                this.Text = $"<html><span style=\"color:{color};font-size:10pt;\">{this.Data["Label"]?.ToString()}</span><br><br>" +
                    $"{ string.Join("<br>", (string[])this.Data["ProzessTypes"]) }</html>";

                element3.Image = (Image)this.Data["FormulaImage1"];
                element4.Image = (Image)this.Data["FormulaImage2"];
            }
            this.TextAlignment = ContentAlignment.TopLeft;
        }

        protected override void CreateChildElements()
        {
            base.CreateChildElements();

            layout = new StackLayoutPanel();
            layout.EqualChildrenWidth = true;
            // Moves the whole row of child elements 180 px right and 30 px down inside the item.
            layout.Margin = new System.Windows.Forms.Padding(180, 30, 0, 0);

            element1 = new LightVisualElement();
            element1.TextAlignment = ContentAlignment.MiddleLeft;
            element1.MinSize = new Size(170, 0);
            // Together with the next line, this stops the child from handling mouse input itself
            // and tells the parent instead, so clicks on the images still reach the list item.
            element1.NotifyParentOnMouseInput = true;
            element1.ShouldHandleMouseInput = false;
            layout.Children.Add(element1);

            element2 = new LightVisualElement();
            element2.TextAlignment = ContentAlignment.MiddleLeft;
            element2.MinSize = new Size(200, 0);
            element2.NotifyParentOnMouseInput = true;
            element2.ShouldHandleMouseInput = false;
            layout.Children.Add(element2);

            element3 = new LightVisualElement();
            element3.TextAlignment = ContentAlignment.MiddleLeft;
            element3.MinSize = new Size(250, 0);
            element3.NotifyParentOnMouseInput = true;
            element3.ShouldHandleMouseInput = false;
            layout.Children.Add(element3);

            element4 = new LightVisualElement();
            element4.TextAlignment = ContentAlignment.MiddleLeft;
            element4.MinSize = new Size(250, 0);
            element4.NotifyParentOnMouseInput = true;
            element4.ShouldHandleMouseInput = false;
            layout.Children.Add(element4);

            Children.Add(layout);

        }

        /// <summary>
        /// Returns the base type so that theme styles written for SimpleListViewVisualItem also
        /// apply to this subclass.
        /// </summary>
        protected override System.Type ThemeEffectiveType
        {
            get
            {
                return typeof(SimpleListViewVisualItem);
            }
        }
    }
}
