using System;
using System.Collections;

namespace GalvaVik.Designer.ImlParser
{
	/// <summary> One token of IML markup: a start, end or empty tag, or a run of passthrough text.
	/// 
	/// Tags carry their prefixed name ("GEN:TABLE") and attributes; every token keeps its raw
	/// text and the 1-based line and column where it begins.
	/// </summary>
	public class ImlToken
	{
		public enum ImlTokenTypes
		{
			StartFullTag,
			EndFullTag,
			EmptyTag,
			PassthroughText
		}
		
		public ImlTokenTypes type;
		public string prefixedName;
		public IDictionary attributes;
		public string text;
		public int beginLine;
		public int beginColumn;
		
		public ImlToken(ImlTokenTypes type, string prefixedName, IDictionary attributes, int beginLine, int beginColumn, string text)
		{
			this.type = type;
			this.prefixedName = prefixedName;
			this.attributes = attributes;
			this.beginLine = beginLine;
			this.beginColumn = beginColumn;
			this.text = text;
		}
		
		/// <summary> The part of the prefixed name before the colon, or "" without one.
		/// </summary>
		public string GetPrefix()
		{
			int colon = prefixedName.IndexOf(':');
			return colon < 0 ? "" : prefixedName.Substring(0, colon);
		}
		
		/// <summary> The tag name after the colon ("TABLE" for "GEN:TABLE").
		/// </summary>
		public string GetTag()
		{
			return prefixedName.Substring(prefixedName.IndexOf(':') + 1);
		}
	}
}
