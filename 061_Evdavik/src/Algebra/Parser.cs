/*
 * Tokenizer for a single line of text. Parserconstants holds the lexical settings and builds a
 * SeparatorArray, which Parser uses to decide where a token ends. Parser keeps the line and a
 * column cursor: Reset installs a line, the Scan methods measure a run from the cursor without
 * moving it, and the Parse methods take that many characters and advance through Skip.
 * StringParser is a Parser that is already reset to a given line.
 */
using System;

namespace Evdavik.Algebra
{
    public sealed class Parserconstants
    {
        public char comment_char;

        public char delimiter;

        public Quotes stringdelimiter;

        public Quotes namedelimiter;

        public int maxline;

        public string whitespace;

        public string separators;

        public string plusminus;

        public string unallowedchars;

        /// <summary>
        /// C style " 0x" hexspecifier
        /// <para/>
        /// http://msdn.microsoft.com/en-us/library/dd927124.aspx
        /// </summary>
        public string hexspecifier;

        /// <summary>
        /// factory that creates a fast lookup for the "breaking char" separatorArray
        /// </summary>
        /// <returns></returns>
        internal SeparatorArray CreateSeparatorArray()
        {
            // separators, whitespace and unallowedchars are iterated, so all three must be
            // non-null before a Parser is built from these settings.
            SeparatorArray result = new SeparatorArray();

            // Marks '\0' as a separator; Preview and NextCharacter return '\0' past the line end,
            // so scans over non-separators stop there.
            result[0] = true;

            foreach (char c in this.separators)
                result[c] = true;
            foreach (char c in this.whitespace)
                result[c] = true;
            foreach (char c in this.unallowedchars)
                result[c] = true;
            return result;
        }
    }

    public class Parser : IItemCursor
    {
        protected int m_Line;
        protected int m_Column;
        protected string m_LineBuf;
        private SeparatorArray m_staticseparators;

        public Parser(Parserconstants pc)
        {
            m_Line = 1;
            m_Column = 0;
            m_LineBuf = string.Empty;

            m_staticseparators = pc.CreateSeparatorArray();
        }

        /// <summary>
        /// test for a sequence at current position
        /// </summary>
        /// <param name="sequence"></param>
        /// <param name="comparison"></param>
        /// <returns></returns>
        public bool MatchSequence(string sequence, StringComparison comparison)
        {
            // A sequence that would run past the end of the line never matches, and String.Compare
            // is never asked to read beyond the buffer.
            if (this.m_Column + sequence.Length > this.m_LineBuf.Length) return false;
            return String.Compare(m_LineBuf, m_Column, sequence, 0, sequence.Length, comparison) == 0;
        }

        /// <summary>
        /// skip a number of chars at the reading front
        /// </summary>
        /// <param name="n"></param>
        public void Skip(int n)
        {
            // Not bounds checked; a column past the line end is treated as end of input by
            // NextCharacter, Preview and FindItem.
            m_Column += n;
        }

        /// <summary>
        /// parse a quoted string. The first character of this
        /// is the quote character itself.
        /// </summary>
        /// <returns></returns>
        public string ParseQuoted(Quotes q)
        {
            int maxindex = m_LineBuf.Length;
            // The cursor sits on the opening quote, so the search starts one character after it.
            int index = m_Column + 1;
            bool haveEscapes = false;

            while (index < maxindex)
            {
                // index is already advanced here, so index-1 is the closing quote and index-2 the
                // character before it; a closing quote preceded by the escape character is kept as
                // text.
                if (m_LineBuf[index++] == q.closing)
                {
                    if (m_LineBuf[index - 2] == q.escape)
                    {
                        haveEscapes = true;
                        continue;
                    }
                    else
                    {
                        // qlength counts both quotes. Example: for "ab" at column 0 the closing
                        // quote sits at 3, index is 4, qlength is 4, the cursor moves past the
                        // quote and Substring(1, 2) gives ab.
                        int qlength = index - m_Column;
                        int reallStart = m_Column;
                        Skip(qlength);
                        if (haveEscapes == false)
                            return m_LineBuf.Substring(reallStart + 1, qlength - 2);

                        // qlength-2 is an upper bound; n is the real length after dropping each
                        // escape character that precedes a closing quote. Example with escape \
                        // and closing ": the text "a\"b" yields a"b with n = 3.
                        var uq = new char[qlength - 2];
                        int n = 0;
                        // index now points at the closing quote, so the copy loop stops just
                        // before it.
                        index--;
                        for (int i = reallStart + 1; i < index; i++)
                        {
                            if (m_LineBuf[i] == q.escape && m_LineBuf[i + 1] == q.closing)
                                continue;
                            uq[n++] = m_LineBuf[i];
                        }
                        return new string(uq, 0, n);
                    }
                }
            }
            // Reached when the line ends without an unescaped closing quote.
            throw new ParseException(ParseException.ErrorCode.NoStringTermination);
        }

        #region Common methods

        /// <summary>
        /// search next item on the line
        /// </summary>
        /// <returns></returns>
        public virtual bool FindItem()
        {
            return FindItem(true);
        }

        /// <summary>
        /// Returns false without a line or at its end. When skipping whitespace it also returns
        /// false if only whitespace remains, and otherwise leaves the cursor on the first
        /// non-whitespace character.
        /// </summary>
        protected bool FindItem(bool CutLeadingSpaces)
        {
            if (m_LineBuf == null)
                return false;

            if (m_Column >= m_LineBuf.Length)
                return false;

            if (CutLeadingSpaces)
                while (char.IsWhiteSpace(m_LineBuf[m_Column]))
                {
                    m_Column++;
                    if (m_Column >= m_LineBuf.Length)
                        return false;
                }
            return true;
        }

        /// <summary>
        /// without moving the reader, peek the next char
        /// <para/>
        /// When no character is left on this line, returns '\0'
        /// </summary>
        /// <returns></returns>
        public char NextCharacter()
        {
            if (m_Column >= m_LineBuf.Length)
                return '\0';
            else
                return this.m_LineBuf[m_Column];
        }

        public void Reset(string line)
        {
            m_Line = 1;
            // The column goes back to 0, so parsing restarts at the start of the new line.
            m_LineBuf = line;
            m_Column = 0;
        }

        public bool IsSeparator(char c)
        {
            return this.m_staticseparators[c];
        }

        public char Preview(int offset)
        {
            // Only looks forward from the cursor; past the line end it yields '\0', as
            // NextCharacter does.
            if (offset < 0) throw new InvalidOperationException();
            offset += m_Column;
            if (offset >= m_LineBuf.Length) return '\0';
            return this.m_LineBuf[offset];
        }

        public string ParseItem(int length)
        {
            // Returns the next length characters and moves the cursor past them; a length of 0
            // gives an empty string and leaves the cursor in place.
            int start = m_Column;
            Skip(length);
            return m_LineBuf.Substring(start, length);
        }

        public string ParseAnyNonSeparator()
        {
            int length = 0;
            // Always ends, at the first separator or at the line end; if the cursor is already on
            // a separator such as whitespace, the result is empty.
            while(!IsSeparator(Preview(length)))
                ++length;
            return ParseItem(length);
        }

        public string ParseAnyLetterOrDigit()
        {
            return ParseItem(ScanAnyLetterOrDigit(0));
        }

        public string ParseAnyLetter()
        {
            return ParseItem(ScanAnyLetter(0));
        }

        public string ParseAnyDigit()
        {
            return ParseItem(ScanAnyDigit(0));
        }

        /// <summary>
        /// offset is counted from the cursor, and so is the result. Example: on ab12+ with the
        /// cursor at 0, ScanAnyLetter(0) is 2 and ScanAnyDigit(2) is 4, so ParseItem(4) would take
        /// ab12.
        /// </summary>
        public int ScanAnyLetterOrDigit(int offset)
        {
            offset += m_Column;
            while (offset < this.m_LineBuf.Length && char.IsLetterOrDigit(this.m_LineBuf[offset]))
                ++offset;
            return offset - m_Column;
        }

        public int ScanAnyLetter(int offset)
        {
            offset += m_Column;
            while (offset < this.m_LineBuf.Length && char.IsLetter(this.m_LineBuf[offset]))
                ++offset;
            return offset - m_Column;
        }

        public int ScanAnyDigit(int offset)
        {
            offset += m_Column;
            while (offset < this.m_LineBuf.Length && char.IsDigit(this.m_LineBuf[offset]))
                ++offset;
            return offset - m_Column;
        }

        #endregion
    }

    public class StringParser : Parser
    {
        public StringParser(Parserconstants pc, string line)
            :base(pc)
        {
            Reset(line);
        }
    }

    /// <summary>
    /// Set of characters: codes below 128 are kept as 128 bits in 16 bytes, and any higher code is
    /// kept in a string that is searched linearly.
    /// </summary>
    internal class SeparatorArray
    {
        private byte[] buf = new byte[16];
        private string m_more = string.Empty;

        public bool this[int index]
        {
            get
            {
                // index>>3 selects the byte and index&7 the bit: ',' (44) is byte 5, bit 4.
                if (index < 128) return (buf[index >> 3] & (1 << (index & 0x7))) != 0;
                return m_more.IndexOf((char)index) >= 0;
            }

            set
            {
                // Characters can only be added; there is no way to clear one.
                if (value == false)
                    throw new NotSupportedException("can set only the true values, false is the default");
                if (index < 128)
                    buf[index >> 3] |= (byte)(1 << (index & 0x7));
                else if (m_more.IndexOf((char)index) < 0)
                    m_more += ((char)index).ToString();
            }
        }
    }
}
