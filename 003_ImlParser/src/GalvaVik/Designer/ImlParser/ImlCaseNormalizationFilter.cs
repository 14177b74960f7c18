using System;
using System.Collections;
using System.Globalization;

namespace GalvaVik.Designer.ImlParser
{
	/// <summary> Filter to set the casing of all tokens to upper or lower case.
	/// 
	/// A filter which, given an upper or lower value for tokenCase, will set the case
	/// of the prefixedName of each token in the given list to that value. In addition,
	/// if the token is a tag, the case of the attributes is also converted.
	/// 
	/// </summary>
	/// <seealso cref="ImlParserUtil">
	/// </seealso>
	public class ImlCaseNormalizationFilter:IImlTokenFilter
	{
		/// <summary>
		/// True selects upper case, false lower case; the constructor always overwrites this
		/// default.
		/// </summary>
		private bool toUpperCase = true;
		
		public ImlCaseNormalizationFilter(bool toUpperCase)
		{
			this.toUpperCase = toUpperCase;
		}
		
		/// <summary>
		/// Changes the tokens in place and returns the same list, so callers holding the original
		/// list see the new case too.
		/// </summary>
		public IList Apply(IList tokenList)
		{
			IList res = tokenList;
			
			IEnumerator enumerator = tokenList.GetEnumerator();
			while (enumerator.MoveNext())
			{
				ImlToken tok = (ImlToken) enumerator.Current;
				
				// Token types not named in the switch are left unchanged.
				switch (tok.type)
				{
					
					// For tags, convert the tag name and the attributes to the required case.
					
					case ImlToken.ImlTokenTypes.EmptyTag: 
					
						case ImlToken.ImlTokenTypes.StartFullTag: 
						if (toUpperCase)
						{
							// Invariant culture keeps the result the same on any machine locale.
							tok.prefixedName = tok.prefixedName.ToUpper(CultureInfo.InvariantCulture);
							tok.attributes = ImlParserUtil.ConvertTo(tok.attributes, true);
						}
						else
						{
							tok.prefixedName = tok.prefixedName.ToLower(CultureInfo.InvariantCulture);
							tok.attributes = ImlParserUtil.ConvertTo(tok.attributes, false);
						}
						break;
						
					
					// End tags carry no attributes, so only the name is converted.
					case ImlToken.ImlTokenTypes.EndFullTag: 
						if (toUpperCase)
						{
							tok.prefixedName = tok.prefixedName.ToUpper(CultureInfo.InvariantCulture);
						}
						else
						{
							tok.prefixedName = tok.prefixedName.ToLower(CultureInfo.InvariantCulture);
						}
						break;
					
					case ImlToken.ImlTokenTypes.PassthroughText: 
						break;
					}
			}
			return res;
		}
	}
}
