/*
 * Maps an XML invoice message onto objects for XmlSerializer. A Message root holds a Version and
 * Documents, Documents holds one Invoic, and Invoic holds a Header, a wrapped array of Line
 * entries and a Summary of totals. The separate Lines root type holds Line elements directly under
 * a Lines element.
 */
using System;
using System.Collections.Generic;

namespace EldaZo.Application.Models
{
    [System.Xml.Serialization.XmlRootAttribute("Lines")]
    public class Lines
    {


        /// <summary>
        /// XmlElement on a list writes each entry as a Line element directly under the Lines root,
        /// with no extra wrapper element.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute("Line")]
        public System.Collections.Generic.List<Line> Line { get; set; }
    }

    [System.Xml.Serialization.XmlRootAttribute("Summary")]
    public class Summary
    {

        /// <summary>
        /// An integer read from the Lines element of Summary, separate from the Lines array on
        /// Invoic.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute("Lines")]
        public int Lines { get; set; }


        [System.Xml.Serialization.XmlElementAttribute("TotQty")]
        public double TotQty { get; set; }


        [System.Xml.Serialization.XmlElementAttribute("TotalIncludingTax")]
        public double TotalIncludingTax { get; set; }
    }

    [System.Xml.Serialization.XmlRootAttribute("Invoic")]
    public class Invoic
    {
        [System.Xml.Serialization.XmlElementAttribute("Header")]
        public Header Header { get; set; }


        /// <summary>
        /// XmlArray wraps the entries in one Lines element, and with no XmlArrayItem each entry is
        /// named after its type, Line.
        /// </summary>
        [System.Xml.Serialization.XmlArrayAttribute("Lines")]
        public Line[] Lines { get; set; }


        [System.Xml.Serialization.XmlElementAttribute("Summary")]
        public Summary Summary { get; set; }
    }

    [System.Xml.Serialization.XmlRootAttribute("Documents")]
    public class Documents
    {

        [System.Xml.Serialization.XmlElementAttribute("Invoic")]
        public Invoic Invoic { get; set; }
    }

    [System.Xml.Serialization.XmlRootAttribute("Message")]
    public class ValroliaInvoiceMessage
    {


        /// <summary>
        /// XmlSerializer reads this with invariant formatting, so a value such as 2.1 needs a dot
        /// as its decimal separator.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute("Version")]
        public double Version { get; set; }


        [System.Xml.Serialization.XmlElementAttribute("Documents")]
        public Documents Documents { get; set; }
    }
}
