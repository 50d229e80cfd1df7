/*
 * Adapts a remote debug text block to TextWriter, so code that writes to a TextWriter sends its
 * output through DebugText to the session's host. CreateWriter builds the chain of session, opened
 * document, text block and writer. Each overridden Write or WriteLine becomes one WriteText call,
 * and format overloads are resolved locally first.
 */
using System;
using System.Text;
using System.IO;

namespace RemoteDbg
{
    public class DebugWriter : TextWriter
    {
        protected DebugText m_text;

        /// <summary>
        /// Any exception while creating the session, opening the document or creating the text
        /// block yields null instead of propagating, so callers must check the result.
        /// </summary>
        public static DebugWriter CreateWriter(string documentname, string textname)
        {
            try
            {
                DebugSession ds = new DebugSession();

                ds.Open(documentname);
                DebugText text = new DebugText(ds, textname);
                DebugWriter writer = new DebugWriter(text);

                return writer;
            }
            catch(Exception)
            {
                return null;
            }

        }

        public DebugWriter(DebugText table)
        {
            m_text = table;
        }

        public override Encoding Encoding
        {
            get { return Encoding.Unicode; }
        }
        public override void Write(string content)
        {
            m_text.WriteText(content);
        }
        /// <summary>
        /// Base TextWriter overloads such as Write(char[]) funnel into this method, which sends one
        /// remote call per character.
        /// </summary>
        public override void Write(char value)
        {
            m_text.WriteText(value.ToString());
        }
        /// <summary>
        /// The newline is appended before sending, so the line and its terminator arrive in a
        /// single WriteText call.
        /// </summary>
        public override void WriteLine(string content)
        {
            m_text.WriteText(content+this.NewLine);
        }
        public override void WriteLine()
        {
            m_text.WriteText(this.NewLine);
        }
        public override void WriteLine(string format, object c1)
        {
            this.WriteLine(String.Format(format, c1));
        }
        public override void WriteLine(string format, object[] param)
        {
            this.WriteLine(String.Format(format, param));
        }
        public override void WriteLine(string format, object c1,  object c2)
        {
            this.WriteLine(String.Format(format, c1, c2));
        }
        public override void WriteLine(string format, object c1, object c2, object c3)
        {
            this.WriteLine(String.Format(format, c1, c2, c3));
        }
        public override void Write(string format, object c1)
        {
            this.Write(String.Format(format, c1));
        }
        public override void Write(string format, object[] param)
        {
            this.Write(String.Format(format, param));
        }
        public override void Write(string format, object c1, object c2)
        {
            this.Write(String.Format(format, c1, c2));
        }
        public override void Write(string format, object c1, object c2, object c3)
        {
            this.Write(String.Format(format, c1, c2, c3));
        }



    }
}
