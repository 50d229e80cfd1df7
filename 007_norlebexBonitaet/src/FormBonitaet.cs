/*
 * Fills the control's two dropdown lists from static string tables, which external switches can
 * replace as semicolon-separated text. The constructor turns each table into key/value pairs keyed
 * by array index, so the bound RatingNote and RatingGrund values are positions in these tables.
 * The rating dropdown is enabled only while a reason after the first entry is selected.
 */
#pragma warning disable IDE1006 // Benennungsstile
using System;
using System.Linq;
using System.Windows.Forms;
using Evdavik.Infrastructure.Attributes;
// ReSharper disable StringLiteralTypo
// ReSharper disable CommentTypo

namespace norlebex.Bonitaet
{
    public partial class FormBonitaet : UserControl
    {
        public static string[] RatingNoten = new string[] {
            "AAA", "AA", "AA-", "A+",
            "A", "A-", "BBB+", "BBB",
            "BBB-", "BB+", "BB", "BB-",
            "B+", "B", "B-", "CCC",
        };

        public static string[] RatingPoD = new string[] {
            "0,01%", "0,02%", "0,03%", "0,05%",
            "0,08%", "0,13%", "0,22%", "0,38%",
            "0,63%", "1,08%", "1,84%", "2,96%",
            "4,28%", "5,79%", "8,99%", "15,0%"
        };

        public static string[] RatingGrund = new string[] { "keiner", "es gibt einen" };
        [ExternalSwitch("RatingNoten")]
        public static string XRatingNoten
        {
            get => string.Join(";", RatingNoten);
            // Empty segments are dropped, so "AAA;;AA" yields two entries.
            set => RatingNoten = value.Split(";".ToCharArray(), StringSplitOptions.RemoveEmptyEntries);
        }
        [ExternalSwitch("RatingPoD")]
        public static string XRatingPoD
        {
            get => string.Join(";", RatingPoD);
            set => RatingPoD = value.Split(";".ToCharArray(), StringSplitOptions.RemoveEmptyEntries);
        }
        [ExternalSwitch("RatingGrund")]
        public static string XRatingGrund
        {
            get => string.Join(";", RatingGrund);
            set => RatingGrund = value.Split(";".ToCharArray(), StringSplitOptions.RemoveEmptyEntries);
        }
        public FormBonitaet() {
            InitializeComponent();

            // The tables are read only here, so a later switch change leaves an existing control's
            // lists as they are. For example, {"keiner", "es gibt einen"} becomes keys 0 and 1.
            grundDataBindingSource.DataSource = Enumerable.Range(0, RatingGrund.Length).Zip(RatingGrund, (x, y) => new BoxData() { key = x, value = y }).ToList();
            ratingDataBindingSource1.DataSource = Enumerable.Range(0, RatingNoten.Length).Zip(RatingNoten, (x, y) => new BoxData() { key = x, value = y }).ToList();
        }

        private void boxGrund_SelectedIndexChanged(object sender, EventArgs e)
        {
            // SelectedIndex is -1 with no selection and 0 for the first reason; both disable
            // boxRating.
            boxRating.Enabled = boxGrund.SelectedIndex > 0;
        }

        private void TableLayoutPanel1_Paint(object sender, PaintEventArgs e)
        {

        }
    }
}
