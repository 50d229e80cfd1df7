/*
 * Collects raw catalog data from files before their types are known, and later turns it into
 * catalog elements. ReadXMLFiles takes either a plain XML file, keyed by "@xml@" plus its root
 * element name, or a packed file of position-checked records. A repeated key overloads the stored
 * stream unless its specification prevents cascading. ResolveTypes and both TryLoadUnused
 * overloads take elements out, and each removes the keys it yields. Load deserializes the bytes
 * and reports a failure instead of throwing.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.IO;
using System.Xml;
using System.Xml.Serialization;

using Evdavik.Services;
using Evdavik.Framework.XmlCnv;
using Evdavik.Framework.Katalog;


namespace StratNav.Frame.Katalog
{

	/// <summary>
	/// Byte buffer with its source file and declared type name; Next links to the stream it
	/// overloaded, so the newest stream heads the chain.
	/// </summary>
	public class KatalogStream
	{
		public readonly byte[] stream;
		public readonly string filename;
		public readonly string fulltype;
		public KatalogStream(string filename,string fulltype,byte[] stream)
		{
			if (stream == null)
				throw new System.ArgumentNullException();
			this.stream = stream;
			this.filename = filename;
			this.fulltype = fulltype;
		}
		public string Text { get { return System.Text.Encoding.Default.GetString(this.stream); } }
		public KatalogStream Next { get; set; }
	}

	[System.Diagnostics.DebuggerDisplay("RawElement {Key} {Xmlfilename} {Contenttype}")]
	public sealed class RawElement : IXmlFileStream
	{
		public KatalogStream stream { get; private set; }
		public string Xmlfilename { get { return stream.filename; } }
		public string Contenttype { get { return stream.fulltype; } }
		public string Key { get; }

		public RawElement(string key, KatalogStream xmlstream)
		{
			if (key == null) throw new System.ArgumentNullException();
			this.Key = key;
			if (xmlstream == null) throw new System.ArgumentNullException();
            stream = xmlstream;
		}

		public System.IO.TextReader CreateReader()
		{
            return new System.IO.StreamReader(new System.IO.MemoryStream(stream.stream,false));
		}

		/// <summary>
		/// Type names that differ and are both non-empty throw; an empty name on either side, or a
		/// difference only in case, is accepted. For example, stored "A.B" with new "a.b" passes,
		/// but stored "A.B" with new "C.D" throws. Only the one hard-coded pair of arrangement type
		/// names is exempt, and only in the listed direction.
		/// </summary>
		public void Overload(KatalogStream newstream)
		{
			if ((stream.fulltype != "AppBuilder.Arrangement.Arrangement") || (newstream.fulltype != "Evdavik.AppComposition.Arrangement.Arrangement"))
			{
			if ((!string.Equals(newstream.fulltype,stream.fulltype,StringComparison.OrdinalIgnoreCase))&&(!string.IsNullOrEmpty(newstream.fulltype))&&(!string.IsNullOrEmpty(stream.fulltype))) 
					throw new System.InvalidOperationException("Type " + newstream.fulltype + "(" + newstream.filename+")" + " is not compatible with " +stream.fulltype + "(" + stream.filename + ")");
			}
			newstream.Next = stream;
			stream = newstream;
		}
	}

	public class RawKatalog
	{
		/// <summary>
		/// Raw elements not yet turned into catalog elements, keyed case-insensitively.
		/// </summary>
		private readonly Dictionary<string, RawElement> m_unused;

		private readonly KatalogSpecification m_specification;

        public IReadOnlyDictionary<string, RawElement> RawElements { get { return m_unused; } }

		public RawKatalog(KatalogSpecification specification)
		{
			m_unused = new Dictionary<string, RawElement>(StringComparer.OrdinalIgnoreCase);
			m_specification = specification ?? new KatalogSpecification();
		}

		public static T Load<T>(byte[] stream) where T : class
		{
			return Load(stream, typeof(T)) as T;
		}

		

		public static object Load(byte[] stream, Type target)
		{
			if (stream == null)
			{
				throw new ArgumentNullException("stream");
			}
			if (target == null) 
			{
				throw new ArgumentNullException("target");
			}
			

			object res;
			try
			{
				var rdr = new XmlSerializer(target);
				var str = new System.IO.StreamReader(new System.IO.MemoryStream(stream,false));
				res = rdr.Deserialize(str);
				str.Close();
			}
			catch(Exception ex)
			{
				var Lines = System.Text.Encoding.Default.GetString(stream).Split(new[] { "\r\n" }, StringSplitOptions.None);
				 int LineError = 0;
                var match = System.Text.RegularExpressions.Regex.Match(ex.Message, @"\((\d+),\s*(\d+)\)");
                if (match.Success)
                {
				  LineError = Math.Max(0, int.Parse(match.Groups[1].Value)-2);
                  int.Parse(match.Groups[2].Value);
				}
				var sb = new StringBuilder ("Error Loading Type " +target.FullName + " From Katalog");
				int max = Math.Min(LineError +10, Lines.Length -1);
				for (int i= LineError; i<=max;i++)
					sb.Append (String.Format ("\r\n{0,4}: {1}",i+1,Lines [i].Substring (0, Math.Min (10, Lines [i].Length)).TrimEnd ().Trim ('\0')));
				// The error goes to the central error handler and null is returned, so callers get
				// no exception from this method.
				Evdavik.Central.Instance.ErrorHandler ().ReportError (new Evdavik.FileRelatedException (ex, sb.ToString ()));
				res = null;
			}				
					return res;
		}
        /// <summary>
        /// Decodes one packed record body with XmlItemList and writes it back as indented UTF-8
        /// XML, so the record is stored the same way as a plain XML file.
        /// </summary>
        private byte[] ReadXml(BinaryReader rdr)
        {
            MemoryStream destMS = new MemoryStream();
            XmlTextWriter destXML = new XmlTextWriter(destMS, Encoding.UTF8)
            {
                Formatting = Formatting.Indented
            };
            var xnlst = new XmlItemList();
            xnlst.ReadBinary(rdr);
            xnlst.WriteItems(destXML);
            destXML.Close();
            return destMS.ToArray();
        }

        public void ReadXMLFiles(string filename)
        {
            using (FileStream fs = new FileStream(filename, FileMode.Open, FileAccess.Read))
            {
                //1. test ob xml file
                var ch = new char[24];

                // Peeks at the start to tell XML text from the packed format. The StreamReader
                // reads ahead, so the seek back to 0 is needed before either reader uses the
                // stream.
                new StreamReader(fs).Read(ch, 0, 24);
                fs.Seek(0, SeekOrigin.Begin);
                if (new string(ch, 0, 6) == "<?xml ")
                {
                    ReadSingleXmlFile(fs);
                    return;
                }

                string Type = null;
                string Key = null;

                try
                {

                    BinaryReader rdr_br = new BinaryReader(fs, Encoding.UTF8);
                    // Each record is an Int32 holding the absolute position where its header ends,
                    // then key, type and source name, then an Int32 holding the position where its
                    // body ends, then the body. Both positions are checked, so a shifted record
                    // fails instead of being misread.
                    while (fs.Position < fs.Length)
                    {
                        int n = rdr_br.ReadInt32();
                        Key = rdr_br.ReadString();   //Name
                        Type = rdr_br.ReadString();  //full Type Name
                        var XMLFilename = rdr_br.ReadString();  //Original File name
                        if (rdr_br.BaseStream.Position != n)
                        {
                            throw new InvalidOperationException("Lesefehler " + Key + ":" + Type + ":" + XMLFilename);
                        }
                        n = rdr_br.ReadInt32();
                        StoreFile(Key, m_specification[Key]?.PreventCascading ?? false, new KatalogStream(XMLFilename, Type, ReadXml(rdr_br)));
                        if (rdr_br.BaseStream.Position != n)
                        {
                            throw new InvalidOperationException("Lesefehler " + Key + ":" + Type + ":" + XMLFilename);
                        }
                    }
                    rdr_br.Close();
                }
                catch (Exception ex)
                {
                    // Key and Type still hold the previous record's values if reading the next
                    // header fails.
                    throw new InvalidOperationException("Key=" + Key + ", Type=" + Type, ex);
                }
            }
        }

        /// <summary>
        /// The key comes from the first element's name, so two files with the same root element
        /// share one key and overload each other.
        /// </summary>
        private void ReadSingleXmlFile(FileStream fs)
        {
            string Key = null;
            var xmlr = XmlReader.Create(fs);
            while (xmlr.Read())
            {
                if (xmlr.NodeType == XmlNodeType.Element)
                {
                    Key = ("@xml@" + xmlr.Name);
                    break;
                }
            }
            xmlr.Close();
            if (!string.IsNullOrEmpty(Key))
            {
                fs.Seek(0, SeekOrigin.Begin);
                var ba = new byte[fs.Length];
                fs.Read(ba, 0, ba.Length);

                StoreFile(Key, false, new KatalogStream(fs.Name, null, ba));
            }
            else
            {
                Evdavik.Central.Instance.Console().Prompt("File " + fs.Name + " could not be identified as xml",
                    Evdavik.ConsoleCategory.Critical);
            }
        }

        private void StoreFile(string name, bool PreventCascading, KatalogStream stream)
        {
            // The first stream for a name creates the entry; a later one overloads it, unless
            // cascading is prevented, in which case the new stream is dropped.
            if (!this.m_unused.TryGetValue(name, out var rk))
                this.m_unused.Add(name, new RawElement(name, stream) );
            else 
            if (!PreventCascading) { rk.Overload(stream); }
        }

        /// <summary>
        /// Yields only specified names whose stored stream has a type name that TypeReader
        /// resolves, and uses that type rather than the specification's. Because this is an
        /// iterator, nothing is removed until the sequence is enumerated.
        /// </summary>
        public IEnumerable<IKatalogElement> ResolveTypes()
        {
            //Processing for elements with explicit Type Attribute
            foreach (var spec in m_specification.Values)
            {
                if (m_unused.TryGetValue(spec.Name, out var raw) && !string.IsNullOrEmpty(raw.Contenttype))
                {
                    var tp =  Evdavik.AppComposition.Markup.TypeReader.FindType(raw.Contenttype);
                    if (tp != null)
                    {
                        m_unused.Remove(raw.Key);
                        yield return new KatalogElement(spec.Name, tp, raw.stream);
                    }
                }
            }
        }

        /// <summary>
        /// Turns every remaining raw element into a catalog element. The declared type name is used
        /// if it resolves; otherwise a plain XML root is matched against the known config-file
        /// types, which also supplies the key. Elements that do not match are still yielded, with
        /// no type. Removal runs only after the loop, so it happens only if the caller enumerates
        /// to the end.
        /// </summary>
        public IEnumerable<IKatalogElement> TryLoadUnused()
        {
            var lst = new List<string>();
            KnownConfigFiles kcf = null;
            foreach (var raw in RawElements.Values)
            {
                Type tp = null;
                var key = raw.Key;
                if (!string.IsNullOrEmpty(raw.Contenttype))
                {
                    tp =  Evdavik.AppComposition.Markup.TypeReader.FindType(raw.Contenttype);
                }
                if (tp == null)
                {
                    kcf ??= new KnownConfigFiles();
                    if (raw.Key.StartsWith("@xml@"))
                    {
                        var realkey = key.Substring("@xml@".Length);
                        var res = kcf.Match(realkey);
                        if (res != null)
                        {
                            tp = res.Value.Item2;
                            key = res.Value.Item1;
                        }
                    }
                }
                if (key != null)
                {
                    lst.Add(key);
                    yield return new KatalogElement(key, tp, raw.stream);
                }
                else
                {
                    Evdavik.Central.Instance.Console().Prompt("File " + raw.stream.filename + " could not be identified as a known type",
                        Evdavik.ConsoleCategory.Critical);
                }
            }
            if (lst.Count == m_unused.Count) { m_unused.Clear(); }
            else foreach (var l in lst) m_unused.Remove(l);
        }

        public IKatalogElement TryLoadUnused(KatalogElementSpecification spec)
        {
            IKatalogElement res = null;
            if (RawElements.TryGetValue(spec.Name, out var raw))
            {
                res = spec.CreateElement(raw.stream);
                m_unused.Remove(spec.Name);
            }
            if (RawElements.TryGetValue("@xml@" + XMLTypeName(spec.ElementType), out raw))
            {
                res = spec.CreateElement(raw.stream);
                m_unused.Remove(raw.Key);
            }
            return res;
        }

        /// <summary>
        /// The precedence is a non-empty XmlRoot element name, then the XmlType name as given, then
        /// the class name. For example, a class Foo marked [XmlRoot("bar")] maps to "bar".
        /// </summary>
        private static string XMLTypeName(Type T)
        {
            var attrs = T.GetCustomAttributes(typeof(XmlRootAttribute), false);
            if (attrs.Length > 0 && !string.IsNullOrEmpty(((XmlRootAttribute)attrs[0]).ElementName)) return ((XmlRootAttribute)attrs[0]).ElementName;

            attrs = T.GetCustomAttributes(typeof(XmlTypeAttribute), false);
            if (attrs.Length > 0) return ((XmlTypeAttribute)attrs[0]).TypeName;
            return T.Name;
        }


        /// <summary>
        /// Maps XML root names to the name and type of each config-file attribute registered with
        /// the loaded modules. A root name claimed by two or more types is removed, so files with
        /// that root stay unmatched.
        /// </summary>
        class KnownConfigFiles
        {
            private readonly Dictionary<string, (string, Type)> m_dict;

            public KnownConfigFiles()
            {
                var kat = Evdavik.Central.Instance.Get(Evdavik.AppComposition.Markup.AppSetup.LoadedModules).GetKatalog("ConfigFile");
                m_dict = new  Dictionary<string, (string, Type)>();
                var dup = new List<string>();
                foreach (var attr in kat.Values.Select(x => x.attr as Evdavik.Infrastructure.Attributes.ConfigFileAttribute).Where(x => x != null))
                {
                    var name = RawKatalog.XMLTypeName(attr.TargetType);
                   if ( m_dict.ContainsKey(name))
                        dup.Add(name);
                   else
                    m_dict.Add(name, (attr.Name,attr.TargetType));
                }
                foreach (var d in dup) m_dict.Remove(d);

            }

            public (string, Type)? Match(string xmlRootElement)
            {
                if (m_dict.TryGetValue(xmlRootElement, out var res)) return res;
                return null;
            }
        }
    }
}
