/*
 * Abstract base for distribution illustrations that serializes to XML; Name is accepted under six
 * element spellings, and subclasses supply the description, expected value, HTML formula and
 * emptiness test.
 */
using teldarel.common;
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Xml.Serialization;

#nullable enable
namespace Evdavik.Distribution;

[DebuggerDisplay("Illustration {Name} {HtmlFormula()}")]
public abstract class Illustration : INotifyPropertyChanged
{
    [XmlIgnore]
    protected CT m_readname;

    /// <summary>
    /// While reading, the serializer sets NameType to the CT member that matches the element it
    /// found.
    /// </summary>
    [XmlElement("Name")]
    [XmlElement("name")]
    [XmlElement("Typ")]
    [XmlElement("typ")]
    [XmlElement("Type")]
    [XmlElement("type")]
    [XmlChoiceIdentifier("NameType")]
    public string? Name { get; set; }

    public CT NameType
    {
        get
        {
            // This always reports Name, so writing emits the Name element whatever spelling was
            // read.
            return CT.Name;
        }
        set
        {
            m_readname = value;
        }
    }

    public abstract string Description(currency currency);

    public abstract double Erwartungswert();

    public Illustration Clone()
    {
        // This is a shallow copy, so reference fields stay shared with the original.
        return (Illustration)MemberwiseClone();
    }

    public virtual string? Validate()
    {
        return null;
    }

    public abstract string HtmlFormula();

    public abstract bool IsEmpty();

    public event PropertyChangedEventHandler? PropertyChanged;

    protected void OnPropertyChanged(string item)
    {
        this.PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(item));
    }

    /// <summary>
    /// The member names must match the element names above exactly for the choice mapping to work.
    /// </summary>
    public enum CT
    {
        Name,
        name,
        Typ,
        typ,
        Type,
        type,
    }
}
