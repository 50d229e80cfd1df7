/*
 * Consumes a string two characters at a time, turning each pair into an integer.
 */
using System;

namespace Evdavik.DropZone;

public class Base64StreamReader
{
    readonly string _text;
    int m_position;

    public Base64StreamReader(string text)
    {
        _text = text;
    }

    public Int32 Read2CharInt()
    {
        // Needs Rest of at least 2, or indexing past the end of the text throws.
        var v = Base64Converter.FromBase64ToUInt(_text[m_position], _text[m_position + 1]);
        m_position += 2;
        return (Int32)v;
    }

    public int Rest { get { return _text.Length - m_position; } }
}
