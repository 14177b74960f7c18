using System;
using System.Collections;
using System.Globalization;
using System.IO;
using System.Xml;
using System.Xml.Schema;
using System.Xml.Serialization;

namespace GalvaVik.Designer.ImlParser
{
	/// <summary> The parser policy (Parser.policy, checked against ParserConfigurationXML.xsd):
	/// the prefixes the parser knows, the tags each supports and the rules on their attributes.
	/// 
	/// Init names the files, ValidatePolicy checks the policy against the schema, ReadPolicy
	/// loads it; each returns the list of problems found, empty when there are none.
	/// </summary>
	public class PolicyManager
	{
		private static string xsdPath;
		private static string policyPath;
		// Upper-cased prefix name -> PrefixType
		private static Hashtable prefixes = new Hashtable();
		
		public static void Init(string xsdFilePath, string policyFilePath)
		{
			xsdPath = xsdFilePath;
			policyPath = policyFilePath;
			prefixes = new Hashtable();
		}
		
		public static bool IsConfiguedPrefix(string prefix)
		{
			return prefixes.ContainsKey(prefix.ToUpper(CultureInfo.InvariantCulture));
		}
		
		public static IList ValidatePolicy()
		{
			ArrayList errors = new ArrayList();
			try
			{
				XmlReaderSettings settings = new XmlReaderSettings();
				settings.ValidationType = ValidationType.Schema;
				settings.Schemas.Add(null, xsdPath);
				settings.ValidationEventHandler += delegate(object sender, ValidationEventArgs e)
				{
					errors.Add(String.Format("{0} (line {1}, position {2})", e.Message, e.Exception.LineNumber, e.Exception.LinePosition));
				};
				using (XmlReader reader = XmlReader.Create(policyPath, settings))
				{
					while (reader.Read()) { }
				}
			}
			catch (Exception ex)
			{
				errors.Add(ex.Message);
			}
			return errors;
		}
		
		public static IList ReadPolicy()
		{
			ArrayList errors = new ArrayList();
			try
			{
				ParserConfigurationXml config;
				using (StreamReader reader = new StreamReader(policyPath))
				{
					config = (ParserConfigurationXml) new XmlSerializer(typeof(ParserConfigurationXml)).Deserialize(reader);
				}
				Hashtable read = new Hashtable();
				if (config.LexerPolicy != null)
				{
					foreach (PrefixType prefix in config.LexerPolicy)
						read[prefix.Name.ToUpper(CultureInfo.InvariantCulture)] = prefix;
				}
				prefixes = read;
			}
			catch (Exception ex)
			{
				errors.Add(ex.InnerException == null ? ex.Message : ex.Message + " " + ex.InnerException.Message);
			}
			return errors;
		}
		
		/// <summary> The policy of a prefix, or null when the prefix is not configured.
		/// </summary>
		public static PrefixType GetPrefixPolicy(string prefix)
		{
			return (PrefixType) prefixes[prefix.ToUpper(CultureInfo.InvariantCulture)];
		}
		
		/// <summary> Whether the prefix's policy lists the tag, compared without case; a prefix
		/// with no SupportedTags list supports every tag.
		/// </summary>
		public static bool IsSupportedTag(PrefixType policy, string tag)
		{
			if (policy.SupportedTags == null || policy.SupportedTags.Tags == null || policy.SupportedTags.Tags.Trim().Length == 0)
				return true;
			foreach (string supported in policy.SupportedTags.Tags.Split(new char[] {' ', ',', '\t', '\r', '\n'}, StringSplitOptions.RemoveEmptyEntries))
			{
				if (String.Compare(supported, tag, StringComparison.OrdinalIgnoreCase) == 0)
					return true;
			}
			return false;
		}
		
		/// <summary> Reports every markup element whose prefix is not configured, and every
		/// unsupported tag of a prefix whose unsupported-tag action is Error.
		/// </summary>
		public static IList RunSemanticValidations(LanrodexRootElement root)
		{
			ArrayList errors = new ArrayList();
			Validate(root.GetTopLevelElements(), errors);
			return errors;
		}
		
		private static void Validate(IList elements, IList errors)
		{
			foreach (LanrodexElement element in elements)
			{
				LanrodexMarkupElement markup = element as LanrodexMarkupElement;
				if (markup == null) continue;
				PrefixType policy = GetPrefixPolicy(markup.GetPrefix());
				if (policy == null)
					errors.Add(new ImlParseMessage(markup.GetToken(), "Prefix " + markup.GetPrefix() + " is not configured"));
				else if (!IsSupportedTag(policy, markup.GetTag()) &&
					(policy.UnSupportedTags == null || policy.UnSupportedTags.Action == UnsupportedTagActionType.Error))
					errors.Add(new ImlParseMessage(markup.GetToken(), "Unsupported tag " + markup.GetPrefixedName()));
				Validate(markup.GetImmediateChildren(), errors);
			}
		}
	}
}
