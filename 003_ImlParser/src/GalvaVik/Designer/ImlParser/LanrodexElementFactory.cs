using System;
using System.Collections;

namespace GalvaVik.Designer.ImlParser
	{
		/// <summary> Utility class to create an Is-Dom (document object model) from a well-formed token list.
		/// 
		/// </summary>
		/// <seealso cref="LanrodexElement">
		/// </seealso>
		/// <seealso cref="LanrodexRootElement">
		/// </seealso>
		/// <seealso cref="LanrodexTextElement">
		/// </seealso>
		/// <seealso cref="LanrodexMarkupElement">
		/// </seealso>
		public class LanrodexElementFactory
		{
			/// <summary> Builds Is-Dom from IList.
			/// 
			/// Returns a list of the top-level Is-Dom elements built from the given
			/// well-formed token list.
			/// 
			/// </summary>
			/// <returns> 	IList
			/// 
			/// </returns>
			public IList ConstructDom(IList wellFormedTokenList)
			{
				// Top-level elements only; nested content lives inside the markup elements.
				IList domList = new ArrayList();
				IEnumerator iter = wellFormedTokenList.GetEnumerator();
				while (iter.MoveNext())
				{
					var curTok  = (ImlToken) iter.Current;
					if (curTok.type == (ImlToken.ImlTokenTypes.PassthroughText))
					{
						domList.Add(new LanrodexTextElement(curTok.text));
					}
					else if (curTok.type == ImlToken.ImlTokenTypes.StartFullTag)
					{
						// Shares the same enumerator, so the tokens the subtree consumes are
						// skipped here.
						domList.Add(BuildMarkupRecursive(new LanrodexMarkupElement(curTok), iter));
					}
					else if (curTok.type == ImlToken.ImlTokenTypes.EmptyTag)
					{
						domList.Add(new LanrodexMarkupElement(curTok));
					}
					else
					{
						// An end tag at the top level means the tokens are unbalanced.
						throw new System.ArgumentException("ConstructDom does not have well-formed token list");
					}
				}
				return domList;
			}
			
			/// <summary> Build a subtree of Is-Dom below the given element.
			/// 
			/// This is a recursive method meant to be called only internally. It takes an
			/// unterminated markup element and adds the following tokens to it until the
			/// matching end tag is reached.
			/// 
			/// </summary>
			/// <param name="markupElement">
			/// </param>
			/// <param name="iter">
			/// </param>
			/// <returns> 
			/// </returns>
			private LanrodexMarkupElement BuildMarkupRecursive(LanrodexMarkupElement markupElement, IEnumerator iter)
			{
				// If tokens run out before a matching end tag, the element is returned with
				// whatever it has gathered so far, and no error is raised.
				while (iter.MoveNext())
				{
					var curTok = (ImlToken) iter.Current;
					if (curTok.type == ImlToken.ImlTokenTypes.PassthroughText)
					{
						// Simplest case - we can just add passthrough text as a text element.
						markupElement.Add(new LanrodexTextElement(curTok.text));
					}
					else if (curTok.type == ImlToken.ImlTokenTypes.EndFullTag)
					{
						// Found an end tag - exit, end of this markup component tree.
						break;
					}
					else if (curTok.type == ImlToken.ImlTokenTypes.EmptyTag)
					{
						// Empty tag - create markup and put it in.
						markupElement.Add(new LanrodexMarkupElement(curTok));
					}
					else if (curTok.type == ImlToken.ImlTokenTypes.StartFullTag)
					{
						// Start tag - create markup and send it down to continue processing.
						markupElement.Add(BuildMarkupRecursive(new LanrodexMarkupElement(curTok), iter));
					}
				}
				return markupElement;
			}
		}
}
