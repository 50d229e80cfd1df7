/*
 * Tests StratNav's configuration loading. ConfigLoader reads each file of the ConfigStack found in
 * the settings into a RawKatalog, and for the same key a user file overrides the licence file. A
 * KatalogElement stored under a derived type is returned when asked for by its base type. WriteDat
 * builds the binary .dat format by hand, so the loader is checked against known bytes.
 */
using System.IO;
using System.Linq;
using System.Text;
using System.Xml;
using Evdavik;
using Evdavik.Framework.XmlCnv;
using Evdavik.GlobalRes;
using StratNav.Frame.Config;
using StratNav.Frame.Katalog;
using Xunit;

namespace StratNav.Tests
{
	public class StratNavFrameTests
	{
		public class Box { public string Value { get; set; } }
		[System.Xml.Serialization.XmlRoot("Box")] public class DerivedBox : Box { }

		class AppSettings : System.Configuration.ApplicationSettingsBase { }

		static string Dir => Path.GetDirectoryName(typeof(StratNavFrameTests).Assembly.Location);

		/// <summary>A binary .dat: per entry [end of header][key][type][file][end of body][XmlItemList].</summary>
		static void WriteDat(string file, params (string key, string type, string xml)[] entries)
		{
			using (var fs = new FileStream(file, FileMode.Create))
			using (var wr = new BinaryWriter(fs, Encoding.UTF8))
			{
				foreach (var e in entries)
				{
					var header = new MemoryStream();
					using (var hw = new BinaryWriter(header, Encoding.UTF8, true)) { hw.Write(e.key); hw.Write(e.type); hw.Write(e.key + ".xml"); }
					var body = new MemoryStream();
					var items = new XmlItemList();
					// The body is the entry's XML, parsed into an XmlItemList and written in its
					// binary form.
					items.ReadItems(XmlReader.Create(new StringReader(e.xml)));
					using (var bw = new BinaryWriter(body, Encoding.UTF8, true)) items.WriteBinary(bw);
					// Each int is the absolute position where the block after it ends: the current
					// position, plus 4 for the int itself, plus the block length. For a 20-byte
					// header written at position 0 it is 24.
					wr.Write((int)(fs.Position + 4 + header.Length));
					wr.Write(header.ToArray());
					wr.Write((int)(fs.Position + 4 + body.Length));
					wr.Write(body.ToArray());
				}
			}
		}

		[Fact]
		public void ConfigStackReadsPlainAndBinaryDatLaterFileOverriding()
		{
			var plain = Path.Combine(Dir, "frame-plain.dat");
			File.WriteAllText(plain, "<?xml version=\"1.0\"?><Box><Value>plain</Value></Box>");
			var binary = Path.Combine(Dir, "frame-binary.dat");
			// The key "@xml@Box" with an empty type is expected to override the plain file's Box.
			// "Kopf" carries Box's full type name and escaped XML that reads back as "kopf &
			// fuss".
			WriteDat(binary, ("@xml@Box", "", "<Box><Value>binary</Value></Box>"),
				("Kopf", typeof(Box).FullName, "<Box><Value>kopf &amp; fuss</Value></Box>"));

			// The settings are installed before the stack is stored under "ConfigStack", where
			// ConfigLoader is expected to find it.
			My.SetSettings(Central.Instance, new AppSettings());
			var stack = new ConfigStack { LicenseFile = new ConfigItem(plain) };
			stack.UserFiles.Add(new ConfigItem(new FileInfo(binary)));
			Central.Instance.Get(Sole.Settings).Set("ConfigStack", stack);

			var spec = new KatalogSpecification();
			spec.Add("Kopf", typeof(Box));
			var raw = new RawKatalog(spec);
			new ConfigLoader().Load(raw);
			var katalog = new Katalog();
			katalog.AddRange(raw.ResolveTypes().ToList());
			// Box is not in the specification, so it stays raw until TryLoadUnused claims it.
			// After that no raw element is left.
			katalog.Add(raw.TryLoadUnused(new DefaultKatalogElementSpecification("Box", typeof(Box))));

			Assert.Equal("binary", katalog.Get<Box>("Box").Value);
			Assert.Equal("kopf & fuss", katalog.Get<Box>("Kopf").Value);
			Assert.Empty(raw.RawElements);
		}

		/// <summary>An element read as a derived type (the program reads "JAConfig" as JAConfigN) is loaded when it is first asked for by its base
		/// type (the key's): the start loads it in the background, and the first request may come before that ended.</summary>
		[Fact]
		public void AnElementOfADerivedTypeIsLoadedWhenFirstAskedForByItsBaseType()
		{
			// The stream carries DerivedBox's type name, so GetObject<Box> is expected to return a
			// DerivedBox.
			var element = new KatalogElement("Box", typeof(DerivedBox), new KatalogStream("box.xml", typeof(DerivedBox).FullName, Encoding.UTF8.GetBytes("<Box><Value>v</Value></Box>")));
			var box = element.GetObject<Box>();
			Assert.IsType<DerivedBox>(box);
			Assert.Equal("v", box.Value);
		}
	}
}
