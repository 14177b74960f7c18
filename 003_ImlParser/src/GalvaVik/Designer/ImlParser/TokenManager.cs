using System;
using System.Collections;
using System.Text.RegularExpressions;

namespace GalvaVik.Designer.ImlParser
{
	/// <summary> Collects the tokens a scanner finds in IML markup, in document order, and
	/// checks them: filters (case, unsupported tags), well-formedness and the policy's
	/// attribute rules. The checks return the list of problems, empty when there are none.
	/// </summary>
	public class TokenManager
	{
		private IList tokenList = new ArrayList();
		
		public void PassthroughText(int line, int column, string text)
		{
			tokenList.Add(new ImlToken(ImlToken.ImlTokenTypes.PassthroughText, null, null, line, column, text));
		}
		
		public void StartFullTag(string prefixedName, IDictionary attributes, int line, int column, string text)
		{
			tokenList.Add(new ImlToken(ImlToken.ImlTokenTypes.StartFullTag, prefixedName, attributes, line, column, text));
		}
		
		public void EmptyTag(string prefixedName, IDictionary attributes, int line, int column, string text)
		{
			tokenList.Add(new ImlToken(ImlToken.ImlTokenTypes.EmptyTag, prefixedName, attributes, line, column, text));
		}
		
		public void EndFullTag(string prefixedName, int line, int column, string text)
		{
			tokenList.Add(new ImlToken(ImlToken.ImlTokenTypes.EndFullTag, prefixedName, new SortedList(0), line, column, text));
		}
		
		public IList GetTokenList()
		{
			return tokenList;
		}
		
		/// <summary> Upper-cases tag and attribute names, then turns the tags a prefix does not
		/// support into passthrough text where its policy says PassThrough.
		/// </summary>
		public void ApplyFilters()
		{
			tokenList = new ImlCaseNormalizationFilter(true).Apply(tokenList);
			foreach (ImlToken tok in tokenList)
			{
				if (tok.type == ImlToken.ImlTokenTypes.PassthroughText) continue;
				PrefixType policy = PolicyManager.GetPrefixPolicy(tok.GetPrefix());
				if (policy != null && policy.UnSupportedTags != null &&
					policy.UnSupportedTags.Action == UnsupportedTagActionType.PassThrough &&
					!PolicyManager.IsSupportedTag(policy, tok.GetTag()))
					tok.type = ImlToken.ImlTokenTypes.PassthroughText;
			}
		}
		
		/// <summary> Every end tag must close the innermost open start tag of the same name,
		/// and every start tag must be closed.
		/// </summary>
		public IList CheckWellFormedness()
		{
			ArrayList errors = new ArrayList();
			Stack open = new Stack();
			foreach (ImlToken tok in tokenList)
			{
				if (tok.type == ImlToken.ImlTokenTypes.StartFullTag)
				{
					open.Push(tok);
				}
				else if (tok.type == ImlToken.ImlTokenTypes.EndFullTag)
				{
					if (open.Count == 0)
						errors.Add(new ImlParseMessage(tok, "End tag has no start tag"));
					else if (((ImlToken) open.Peek()).prefixedName != tok.prefixedName)
						errors.Add(new ImlParseMessage(tok, "End tag does not match start tag " + ((ImlToken) open.Peek()).prefixedName));
					else
						open.Pop();
				}
			}
			foreach (ImlToken tok in open)
				errors.Add(new ImlParseMessage(tok, "Start tag is not closed"));
			return errors;
		}
		
		/// <summary> Applies the attribute restrictions of each tag's prefix: Required and
		/// Prohibited presence, and ValueRestriction as a regular expression the whole value
		/// must match.
		/// </summary>
		public IList CheckAttributes()
		{
			ArrayList errors = new ArrayList();
			foreach (ImlToken tok in tokenList)
			{
				if (tok.type != ImlToken.ImlTokenTypes.StartFullTag && tok.type != ImlToken.ImlTokenTypes.EmptyTag) continue;
				PrefixType policy = PolicyManager.GetPrefixPolicy(tok.GetPrefix());
				if (policy == null || policy.AttributeRestriction == null) continue;
				foreach (AttributeRestrictionType restriction in policy.AttributeRestriction)
				{
					string value = null;
					foreach (DictionaryEntry attribute in tok.attributes)
					{
						if (String.Compare((string) attribute.Key, restriction.Name, StringComparison.OrdinalIgnoreCase) == 0)
							value = (string) attribute.Value;
					}
					if (value == null)
					{
						if (restriction.Presence == AttributePresenceType.Required)
							errors.Add(new ImlParseMessage(tok, "Attribute " + restriction.Name + " is required"));
					}
					else if (restriction.Presence == AttributePresenceType.Prohibited)
					{
						errors.Add(new ImlParseMessage(tok, "Attribute " + restriction.Name + " is not allowed"));
					}
					else if (restriction.ValueRestriction != null && restriction.ValueRestriction.Length != 0 &&
						!Regex.IsMatch(value, "^(?:" + restriction.ValueRestriction + ")$"))
					{
						errors.Add(new ImlParseMessage(tok, "Attribute " + restriction.Name + " has an invalid value " + value));
					}
				}
			}
			return errors;
		}
	}
}
