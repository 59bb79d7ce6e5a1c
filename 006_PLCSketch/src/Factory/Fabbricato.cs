/*
 * Describes one manufactured unit as an XML-serializable record: identifying strings, a 64-bit
 * serial number and free notes. Every scalar field is written as an attribute, and only Notes is
 * written as a child element.
 */
using System;
using System.Xml.Serialization;
using System.ComponentModel;

namespace PLCSketch.Factory
{
    public class Fabbricato
    {
        [XmlAttribute]
        public string Model { get; set; }

        [XmlAttribute]
        public string Rev { get; set; }
        
        [XmlAttribute]
        public string Date { get; set; }

        [XmlAttribute]
        public UInt64 SN { get; set; }

        [XmlAttribute]
        public string PCB { get; set; }

        [XmlAttribute]
        public string Description { get; set; }

        [XmlAttribute]
        public string FirmwareFile { get; set; }

        [XmlAttribute]
        public string Cliente { get; set; }

        [XmlAttribute]
        public string Commessa { get; set; }

        [XmlAttribute]
        public string UniqueID { get; set; }

        /// <summary>
        /// Because the default is an empty string, XmlSerializer leaves out the Notes element when
        /// the value is empty.
        /// </summary>
        [XmlElement]
        [DefaultValue("")]
        public string Notes { get; set; }

        public Fabbricato()
        {
            
        }
    }
}
