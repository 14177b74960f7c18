using System;
using System.Collections;
using System.Text;
using System.Xml;

namespace GalvaVik.Designer.ImlParser
{
	/// <summary> Turns an Is-Dom into XML and XML back into IML text.
	/// 
	/// Visiting the root gives a GEN:ROOT element of a new XmlDocument holding the top-level
	/// elements; markup elements become elements in NameSpaceUri under their own prefix, with
	/// their attributes in the same namespace and prefix, and text becomes text nodes.
	/// GetImlDocument writes the content of such an element back as IML.
	/// </summary>
	public class LanrodexXmlSerializer:ILanrodexElementVisitor
	{
		public const string NameSpaceUri = "http://www.galvavik.com/designer/iml/";
		private const string RootPrefix = "GEN";
		private const string RootName = "ROOT";
		
		private XmlDocument document;
		
		public XmlElement Visit(LanrodexRootElement toVisit)
		{
			document = new XmlDocument();
			XmlElement root = document.CreateElement(RootPrefix, RootName, NameSpaceUri);
			document.AppendChild(root);
			foreach (LanrodexElement element in toVisit.GetTopLevelElements())
				root.AppendChild((XmlNode) element.Accept(this));
			return root;
		}
		
		public XmlNode Visit(LanrodexMarkupElement toVisit)
		{
			XmlElement element = document.CreateElement(toVisit.GetPrefix(), toVisit.GetTag(), NameSpaceUri);
			foreach (DictionaryEntry attribute in toVisit.GetAttributes())
			{
				XmlAttribute xmlAttribute = document.CreateAttribute(toVisit.GetPrefix(), (string) attribute.Key, NameSpaceUri);
				xmlAttribute.Value = (string) attribute.Value;
				element.Attributes.Append(xmlAttribute);
			}
			foreach (LanrodexElement child in toVisit.GetImmediateChildren())
				element.AppendChild((XmlNode) child.Accept(this));
			// A start tag closed by an end tag stays a pair even with no content.
			if (!toVisit.IsSimple())
				element.IsEmpty = false;
			return element;
		}
		
		public XmlNode Visit(LanrodexTextElement toVisit)
		{
			return document.CreateTextNode(toVisit.GetText());
		}
		
		object ILanrodexElementVisitor.Visit(LanrodexRootElement toVisit)
		{
			return Visit(toVisit);
		}
		
		object ILanrodexElementVisitor.Visit(LanrodexMarkupElement toVisit)
		{
			return Visit(toVisit);
		}
		
		object ILanrodexElementVisitor.Visit(LanrodexTextElement toVisit)
		{
			return Visit(toVisit);
		}
		
		/// <summary> The IML text of the node's content: tags as written by the parser
		/// ("&lt;GEN:TABLE NAME="x"/&gt;"), text as it stands.
		/// </summary>
		public string GetImlDocument(XmlNode root)
		{
			StringBuilder iml = new StringBuilder();
			foreach (XmlNode child in root.ChildNodes)
				Write(child, iml);
			return iml.ToString();
		}
		
		private void Write(XmlNode node, StringBuilder iml)
		{
			XmlElement element = node as XmlElement;
			if (element == null)
			{
				if (node is XmlCharacterData && !(node is XmlComment))
					iml.Append(node.Value);
				return;
			}
			iml.Append('<').Append(element.Name);
			foreach (XmlAttribute attribute in element.Attributes)
			{
				if (attribute.Prefix == "xmlns" || attribute.Name == "xmlns") continue;
				char quote = attribute.Value.IndexOf('"') >= 0 ? '\'' : '"';
				iml.Append(' ').Append(attribute.LocalName).Append('=').Append(quote).Append(attribute.Value).Append(quote);
			}
			if (element.IsEmpty)
			{
				iml.Append("/>");
				return;
			}
			iml.Append('>');
			foreach (XmlNode child in element.ChildNodes)
				Write(child, iml);
			iml.Append("</").Append(element.Name).Append('>');
		}
	}
}
