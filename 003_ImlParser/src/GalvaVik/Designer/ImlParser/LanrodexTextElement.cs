using System;

namespace GalvaVik.Designer.ImlParser
{
	/// <summary> 
	/// 
	/// Text element for the Is-Dom.
	/// 
	/// This element is the leaf element of the Is-Dom and holds a piece of text.
	/// 
	/// </summary>
	/// <seealso cref="ImlToken">
	/// </seealso>
	public class LanrodexTextElement:LanrodexElement
	{
		private string text;
		
		public override System.Object Accept(ILanrodexElementVisitor visitor)
		{
			return visitor.Visit(this);
		}
		
		/// <summary>
		/// The text is stored as given, including null.
		/// </summary>
		public LanrodexTextElement(string text)
		{
			this.text = text;
		}
		
		/// <summary> Returns an empty string.
		/// 
		/// </summary>
		/// <returns> 
		/// </returns>
		public override System.String ToString()
		{
			return "";
		}
		
		/// <summary> Get text from text element.
		/// 
		/// </summary>
		/// <returns> 
		/// </returns>
		public string GetText()
		{
			return text;
		}
	}
}
