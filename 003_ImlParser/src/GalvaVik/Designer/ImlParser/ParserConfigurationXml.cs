/*
 * Defines the classes that XmlSerializer maps to and from the parser configuration document, all
 * in one designer namespace: a root holding a lexer policy as a list of prefixes and a parser
 * policy, where each prefix carries its name, supported and unsupported tag settings and attribute
 * restrictions.
 */
using System;
using System.Xml;
using System.Xml.Serialization;

namespace GalvaVik.Designer.ImlParser
{
    [XmlRoot(Namespace="http://www.galvavik.com/designer/", IsNullable=false)]
    [XmlType(Namespace="http://www.galvavik.com/designer/")]
    public class ParserConfigurationXml
    {
        /// <summary>
        /// Serialized as a LexerPolicy element wrapping one Prefix element per entry.
        /// </summary>
        [XmlArrayItem("Prefix", IsNullable=false)]
        public PrefixType[] LexerPolicy;
        public ParserType ParserPolicy;

        public ParserConfigurationXml()
        {
        }
    }

    [XmlType(Namespace="http://www.galvavik.com/designer/")]
    public class PrefixType
    {
        public string Name;
        public SupportedTagsType SupportedTags;
        public UnSupportedTagsType UnSupportedTags;
        /// <summary>
        /// With no wrapper element, each restriction appears as its own AttributeRestriction
        /// element directly under the prefix.
        /// </summary>
        [XmlElement("AttributeRestriction")]
        public AttributeRestrictionType[] AttributeRestriction;

        public PrefixType()
        {
        }
    }

    [XmlType(Namespace="http://www.galvavik.com/designer/")]
    public class SupportedTagsType
    {
        public string Tags;

        public SupportedTagsType()
        {
        }
    }

    /// <summary>
    /// Has no members, so it maps to an empty ParserPolicy element.
    /// </summary>
    [XmlType(Namespace="http://www.galvavik.com/designer/")]
    public class ParserType
    {
        public ParserType()
        {
        }
    }

    [XmlType(Namespace="http://www.galvavik.com/designer/")]
    public class AttributeRestrictionType
    {
        public string Name;
        public AttributePresenceType Presence;
        public string ValueRestriction;

        public AttributeRestrictionType()
        {
        }
    }

    [XmlType(Namespace="http://www.galvavik.com/designer/")]
    public class UnSupportedTagsType
    {
        public UnsupportedTagActionType Action;

        public UnSupportedTagsType()
        {
        }
    }
}
