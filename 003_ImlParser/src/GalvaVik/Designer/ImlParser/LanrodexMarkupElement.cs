using System;
using System.Collections;

namespace GalvaVik.Designer.ImlParser
{
	/// <summary> Markup element of the Is-Dom: a tag with its attributes and, for a start tag,
	/// the elements up to its end tag.
	/// </summary>
	public class LanrodexMarkupElement:LanrodexElement
	{
		private ImlToken token;
		private ArrayList children = new ArrayList();
		
		public LanrodexMarkupElement(ImlToken token)
		{
			this.token = token;
		}
		
		public override System.Object Accept(ILanrodexElementVisitor visitor)
		{
			return visitor.Visit(this);
		}
		
		public void Add(LanrodexElement element)
		{
			children.Add(element);
		}
		
		/// <summary> True for an empty tag ("&lt;GEN:X/&gt;"), false for a start tag with an end tag.
		/// </summary>
		public bool IsSimple()
		{
			return token.type == ImlToken.ImlTokenTypes.EmptyTag;
		}
		
		public ImlToken GetToken()
		{
			return token;
		}
		
		public string GetPrefixedName()
		{
			return token.prefixedName;
		}
		
		public string GetPrefix()
		{
			return token.GetPrefix();
		}
		
		public string GetTag()
		{
			return token.GetTag();
		}
		
		public IDictionary GetAttributes()
		{
			return token.attributes;
		}
		
		public ArrayList GetImmediateChildren()
		{
			return children;
		}
	}
}
