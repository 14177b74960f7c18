using System;
using System.Collections;

namespace GalvaVik.Designer.ImlParser
{
	/// <summary> Raised when IML cannot be parsed; carries the list of error messages, each
	/// a string or an ImlParseMessage.
	/// </summary>
	public class ImlParseException : Exception
	{
		private IList messages;
		
		public ImlParseException(string message) : this(new ArrayList(new object[] {message}))
		{
		}
		
		public ImlParseException(IList messages) : base(Join(messages))
		{
			this.messages = messages;
		}
		
		public IList GetErrorOrWarnMessages()
		{
			return messages;
		}
		
		private static string Join(IList messages)
		{
			System.Text.StringBuilder sb = new System.Text.StringBuilder();
			foreach (object message in messages)
			{
				if (sb.Length > 0) sb.Append(Environment.NewLine);
				sb.Append(message);
			}
			return sb.ToString();
		}
	}
}
