using System;
using System.Collections;
using System.Globalization;
using System.IO;

namespace GalvaVik.Designer.ImlParser
{
	/// <summary> Helpers shared by the parser's filters and callers.
	/// </summary>
	public class ImlParserUtil
	{
		/// <summary> A copy of the attributes with every name in upper or lower case; values
		/// are kept as they are.
		/// </summary>
		public static IDictionary ConvertTo(IDictionary attributes, bool toUpperCase)
		{
			SortedList converted = new SortedList(attributes.Count);
			foreach (DictionaryEntry attribute in attributes)
			{
				string name = (string) attribute.Key;
				name = toUpperCase ? name.ToUpper(CultureInfo.InvariantCulture) : name.ToLower(CultureInfo.InvariantCulture);
				converted[name] = attribute.Value;
			}
			return converted;
		}
		
		/// <summary> The folder the product is installed in: two levels above the Bin folder
		/// holding this assembly (R\S\Bin\x.dll gives R), the folder that holds Designer\XML.
		/// </summary>
		public static string GetInstallDirectory()
		{
			string location = System.Reflection.Assembly.GetExecutingAssembly().Location;
			DirectoryInfo current = Directory.GetParent(location);
			while (current != null && !current.FullName.ToLower(CultureInfo.InvariantCulture).EndsWith("bin"))
				current = current.Parent;
			if (current == null || current.Parent == null || current.Parent.Parent == null)
				throw new ImlParseException(location + " is not in an installed Bin folder");
			return current.Parent.Parent.FullName;
		}
	}
}
