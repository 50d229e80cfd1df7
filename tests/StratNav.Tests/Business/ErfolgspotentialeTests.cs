/*
 * Tests the success-potential quick check on a made-up definition of five perspectives, each with
 * one question of five options valued 1 to 5. The tests fill an Erfolgspotential with answers and
 * weights. They then lay out and draw the spider chart, check the overall rating when a weight is
 * out of range, and convert an option to its stored result and back.
 */
using System.Drawing;
using System.Linq;
using Evdavik.Render;
using norlebex.EP;
using teldarel.data.erfolgspotentiale;
using teldarel.data.erfolgspotentiale.definition;
using Xunit;
using Perspektive = teldarel.data.erfolgspotentiale.definition.Perspektive;

namespace StratNav.Tests
{
    /// <summary>Success potentials (039 EP): the spider chart of the perspective ratings.</summary>
    public class ErfolgspotentialeTests
    {
        /// <summary>
        /// Perspectives are numbered 10 to 50 and their questions 11 to 51, so question "11"
        /// belongs to perspective "10".
        /// </summary>
        static Quickcheck Definition() => new Quickcheck
        {
            perspektiven = Enumerable.Range(1, 5).Select(i => new Perspektive
            {
                nr = (i * 10).ToString(),
                bezeichnung = "Perspektive " + i,
                fragen = new[]
                {
                    new frage
                    {
                        nr = (i * 10 + 1).ToString(),
                        titel = "Frage " + i,
                        options = Enumerable.Range(1, 5).Select(v => new choice { value = v, text = v.ToString() }).ToArray()
                    }
                }
            }).ToArray()
        };

        [Fact]
        public void SpiderChartIsLaidOutAndDrawnForAllPerspectives()
        {
            var def = Definition();
            var ep = new Erfolgspotential();
            ep.SetDefinition(def);
            foreach (var p in def.perspektiven) ep.set_antwort(p.fragen[0].nr, 2);

            var spider = new SpiderRenderInfo(def, false);
            using (var bmp = new Bitmap(1000, 1200))
            using (var g = Graphics.FromImage(bmp))
            {
                // The chart is laid out before SetData and Draw, and only the laid-out size is
                // checked.
                spider.render(new RenderLayoutArgs(g, 600, 800));
                spider.SetData(ep);
                spider.Draw(g, 0, false);
            }
            Assert.True(spider.size.Width > 200);
            Assert.True(spider.size.Height > 200);
        }

        [Fact]
        public void WeightOutsideTheScaleCountsAsIrrelevant()
        {
            var def = Definition();
            var ep = new Erfolgspotential();
            ep.SetDefinition(def);
            // Perspective 10 is answered 0 and all the others 2.
            foreach (var p in def.perspektiven) ep.set_antwort(p.fragen[0].nr, p.nr == "10" ? 0 : 2);
            // an old quick check's weight 3 (EPExtension migrates it): the answer counts as irrelevant
            ep.set_wichtung("11", 3);
            // Weight 3 is read back as 0.
            Assert.Equal(0, ep.get_wichtung("11"));
            // With question 11 set aside, the overall rating comes to 3 to five places.
            Assert.Equal(3, ep.GesamtratingErfolgspotentiale(), 5);
        }

        [Fact]
        public void OldQuickCheckResultGivesBackItsOption()
        {
            var def = Definition();
            // Option 3 of question 21 survives the round trip through its result text.
            Assert.Equal(3, def.ResultToOption("21", def.OptionToResult("21", 3).ToString()));
        }
    }
}
