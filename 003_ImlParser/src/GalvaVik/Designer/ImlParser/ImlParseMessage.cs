using System;

namespace GalvaVik.Designer.ImlParser
{
	/// <summary> One error found while parsing or validating IML, with the token it concerns
	/// (null when it concerns no single token).
	/// </summary>
	public class ImlParseMessage
	{
		public ImlToken token;
		public string rawErrorMessage;
		
		public ImlParseMessage(ImlToken token, string rawErrorMessage)
		{
			this.token = token;
			this.rawErrorMessage = rawErrorMessage;
		}
		
		public override string ToString()
		{
			if (token == null)
				return rawErrorMessage;
			return String.Format("{0} at Line {1}, Column {2}: {3}", rawErrorMessage, token.beginLine, token.beginColumn, token.text);
		}
	}
}
