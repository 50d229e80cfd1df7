/*
 * Round-trips a typed member through an XML-backed document built from a template with one
 * registered extension, and checks two rejections: writing a member the document lacks, and two
 * extensions declaring the same name. The static member key and the Template helper are shared by
 * all three tests.
 */
using System;
using System.IO;
using System.Xml;
using Evdavik.Documents;
using Xunit;

namespace StratNav.Tests
{
    public class Kennzahl
    {
        public string Name { get; set; }
        public double Wert { get; set; }
    }

    public class DocumentsTests
    {
        /// <summary>
        /// The string converts implicitly to a typed member key, so doc[KZ] and Get(KZ) return a
        /// Kennzahl.
        /// </summary>
        static readonly DocMbr<Kennzahl> KZ = "TEST.KENNZAHL";

        class KennzahlExtension : Extension
        {
            public KennzahlExtension(params MemberSpecification[] specs)
            {
                foreach (var s in specs) AddSpecification(s);
            }
        }

        static DocTemplate Template()
        {
            var t = new DocTemplate();
            t.RegisterExtension(new KennzahlExtension(KZ.DefaultSpecification()));
            return t;
        }

        [Fact]
        public void DocumentMembersAreSavedToXmlAndReadBack()
        {
            var templ = Template();
            var doc = new XMLBasedDocument(templ);
            // The document gets an XmlDocument with a root element before SaveData, because
            // SaveData writes its members into this XML.
            doc.XmlDocument = new XmlDocument();
            doc.XmlDocument.AppendChild(doc.XmlDocument.CreateElement("Unternehmen"));
            doc[KZ] = new Kennzahl { Name = "EBIT", Wert = 12.5 };
            doc.SaveData();
            var str = new MemoryStream();
            doc.Save(str);

            // Rewinds the stream so that Load reads from the start of the saved bytes.
            str.Position = 0;
            var read = new XMLBasedDocument(templ);
            read.Load(str, "test.xml");
            read.LoadData();
            var k = read.Get(KZ);
            Assert.Equal("EBIT", k.Name);
            Assert.Equal(12.5, k.Wert);
            Assert.Equal("test.xml", read.DocumentName);
        }

        [Fact]
        public void WritingAMemberTheDocumentLacksThrows()
        {
            var doc = new XMLBasedDocument(Template());
            // The indexer gives null for an unknown name, while Set on the same name throws.
            Assert.Null(doc["TEST.UNKNOWN"]);
            Assert.Throws<InvalidOperationException>(() => doc.Set("TEST.UNKNOWN", 1));
        }

        [Fact]
        public void TwoExtensionsWithTheSameMemberNameAreRejected()
        {
            var t = Template();
            // The test expects the lowercase name to clash with "TEST.KENNZAHL", so the duplicate
            // check ignores case.
            t.RegisterExtension(new KennzahlExtension(new MemberSpecification<Kennzahl>("test.kennzahl")));
            Assert.Throws<ArgumentException>(() => new XMLBasedDocument(t));
        }
    }
}
