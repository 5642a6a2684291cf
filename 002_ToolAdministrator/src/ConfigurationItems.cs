/*
 * Holds settings written to and read from XML: a color list plus flags for slot locking, column
 * visibility and percentage display. Each color is wrapped in ColorEx, which hides the Color from
 * the serializer and stores it as an HTML-style text attribute instead, converting back on read.
 */
using System;
using System.Drawing;
using System.Xml.Serialization;

namespace ToolAdministrator
{
    public class ConfigurationItems
    {
        #region Serialized variables
        /// <summary>
        /// Color list 
        /// </summary>
        [XmlArray("ColorList", IsNullable = false)]
        public ColorEx[] ColorList;

        [XmlElement("LockSlot", IsNullable = false)]
        public Boolean lockSlot = false;

        [XmlElement("ColumnNameVisible", IsNullable = false)]
        public Boolean columnNameVisible;

        [XmlElement("ColumnDiameterVisible", IsNullable = false)]
        public Boolean columnDiameterVisible;

        [XmlElement("ShowPercentage", IsNullable = false)]
        public Boolean showPercentage = false;
        #endregion
        /// <summary>
        /// XmlSerializer needs this parameterless constructor to create the object before it fills
        /// the fields.
        /// </summary>
        public ConfigurationItems()
        {
        }

    }
    [Serializable()]
    public struct ColorEx
    {
        #region Properties
        /// <summary>
        /// The only stored value; Color and ColorHtml both read and write it.
        /// </summary>
        private Color m_color;
        #endregion
        #region Public constructors
        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="color"></param>
        public ColorEx(Color color)
        {
            m_color = color;
        }
        #endregion
        #region Public properties
        /// <summary>
        /// Color, ignored by xml serialization
        /// </summary>
        [XmlIgnore]
        public Color Color
        {
            get
            {
                return m_color;
            }
            set
            {
                this.m_color = value;
            }
        }

        /// <summary>
        /// Color for xml serialization only, Value written into Xml file is e.g. #FF8040
        /// </summary>
        [XmlAttribute]
        public String ColorHtml
        {
            get
            {
                // Alpha is not written, so a semi-transparent color reads back as opaque after a
                // save and load.
                return ColorTranslator.ToHtml(Color);
            }
            set
            {
                // FromHtml parses the text written by the getter.
                Color = ColorTranslator.FromHtml(value);
            }
        }
        #endregion
        #region Public interface
        #region Simplifucations
        /// <summary>
        /// Conversion to class Color
        /// </summary>
        /// <param name="colorEx"></param>
        public static implicit operator Color(ColorEx colorEx)
        {
            return colorEx.Color;
        }
        /// <summary>
        /// Together with the operator above, this lets callers assign plain Color values to
        /// ColorList entries and read them back as Color.
        /// </summary>
        public static implicit operator ColorEx(Color color)
        {
            return new ColorEx(color);
        }
        #endregion
        #endregion
    }

}
