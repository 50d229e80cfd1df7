/*
 * Exception that records which parse error occurred, as a value of its nested enum, plus an
 * optional text; neither is passed to the base exception, so its message stays the default one.
 */
using System;

namespace Evdavik.Algebra
{
    public class ParseException : Exception
    {
        private ErrorCode ec;

        private string inf;

        public ParseException(ErrorCode c)
        {
            this.ec = c;
        }

        public ParseException(ErrorCode c, string text)
        {
            this.ec = c;
            this.inf = text;
        }

        public enum ErrorCode
        {
            NoStringTermination=0,
            TokenExpected,
            AlnumExpected,
            NumberExpected,
            StringExpected
        };
    }
}
