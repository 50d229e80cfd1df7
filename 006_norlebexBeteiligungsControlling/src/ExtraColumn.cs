/*
 * ExtraColumn defines a user column (id, heading, format code, totals flag), and extra holds one
 * holding's value for a column id.
 */
using System;
using RowSet;
using System.Xml.Serialization;

namespace norlebex.BeteiligungsControlling
{
    public class extra
    {
        public int id { get; set; }
        public double value { get; set; }
        /// <summary>
        /// XmlSerializer needs this parameterless constructor to create instances when reading
        /// extra elements.
        /// </summary>
        public extra() : base() { }
        public extra(int id, double value)
        {
            this.id = id;
            this.value = value;
        }

    }
    public class ExtraColumn 
    {
        public int id { get; set; }
        public String name { get; set; }
       
        public int format { get; set; }
        public bool sum { get; set; }
    }
}
