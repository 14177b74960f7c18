using System;
using System.Collections;

namespace GalvaVik.Designer.ImlParser
{
	/// <summary> Root of the Is-Dom: holds the top-level elements of one IML document.
	/// </summary>
	public class LanrodexRootElement:LanrodexElement
	{
		private IList topLevelElements;
		
		public LanrodexRootElement(IList topLevelElements)
		{
			this.topLevelElements = topLevelElements;
		}
		
		public override System.Object Accept(ILanrodexElementVisitor visitor)
		{
			return visitor.Visit(this);
		}
		
		public IList GetTopLevelElements()
		{
			return topLevelElements;
		}
		
		/// <summary> Checks that every markup element in the tree has a tag name, as the XML form
		/// needs one; throws an ImlParseException naming each one that has none.
		/// </summary>
		public void ValidateMarkupElements()
		{
			ArrayList errors = new ArrayList();
			CollectInvalid(topLevelElements, errors);
			if (errors.Count != 0)
				throw new ImlParseException(errors);
		}
		
		private static void CollectInvalid(IList elements, IList errors)
		{
			foreach (LanrodexElement element in elements)
			{
				LanrodexMarkupElement markup = element as LanrodexMarkupElement;
				if (markup == null) continue;
				if (markup.GetTag().Length == 0)
					errors.Add(new ImlParseMessage(markup.GetToken(), "Tag has no name"));
				CollectInvalid(markup.GetImmediateChildren(), errors);
			}
		}
	}
}
