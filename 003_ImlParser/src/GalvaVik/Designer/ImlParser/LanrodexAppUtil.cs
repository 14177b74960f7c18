/*
 * Expands the children of a ForEach element into several renamed copies built in the same
 * XmlDocument. SplitForEach returns a flat list of cloned nodes, optionally wrapped per copy in
 * GROUP elements, and renames each child from a table of per-copy names or by numbering it.
 * SplitForEachV2 instead builds one GROUP per prefix/suffix pair inside a single outer GROUP whose
 * TYPE is ForEach. Neither method attaches its output to the tree or changes forEachNode, so the
 * caller must insert the result and remove the original itself.
 */
using System;
using System.Collections;
using System.Xml;

namespace GalvaVik.Designer.ImlParser
{
	public class LanrodexAppUtil
	{

        	/// <summary>
		/// forEachNode has the saved ForEach node content in memory
		/// We split the ForEach node content into several nodes according to 
		/// newNames hashtable
		/// Some Groups may be nested in the ForEach node.
		/// Each group should be duplicated also
		/// </summary>
		public static ArrayList SplitForEach(XmlElement forEachNode, Hashtable newNamesMap, ArrayList groupNamesList)
		{
			// An empty map yields null rather than an empty list, so callers must check for null.
			if (newNamesMap.Count == 0) return null;
			Hashtable usedNames = new Hashtable();  // store all unique names added

			// find out the baseCopyCount
			int baseCopyCount = 0;
			// The copy count is the length of whichever name list the Hashtable enumerates first;
			// every list is indexed by copy number below, so all lists need at least that many
			// entries.
			foreach(ArrayList newNames in newNamesMap.Values)
			{
				baseCopyCount = newNames.Count;
				break;
			}

			ArrayList result = new ArrayList();
			for(int baseCopyIndex = 0; baseCopyIndex < baseCopyCount; baseCopyIndex++)
			{
				// if there is a group surrounding the fieldset
				// append the group node
				XmlElement groupNode = null;
				// A copy gets a GROUP wrapper only when groupNamesList has an entry at its index;
				// later copies add their children straight to the result, e.g. two group names and
				// three copies give two GROUPs followed by the third copy's loose nodes.
				if (groupNamesList != null && groupNamesList.Count > baseCopyIndex)
				{
					groupNode = forEachNode.OwnerDocument.CreateElement(forEachNode.Prefix, "GROUP", forEachNode.NamespaceURI);
					XmlAttribute groupNameAttribute = forEachNode.OwnerDocument.CreateAttribute(forEachNode.Prefix, "NAME", forEachNode.NamespaceURI);
					groupNameAttribute.Value = (string)groupNamesList[baseCopyIndex];
					groupNode.Attributes.Append(groupNameAttribute);
					result.Add(groupNode);
				}
				IEnumerator enumChildren = forEachNode.ChildNodes.GetEnumerator();
				while(enumChildren.MoveNext())
				{
					XmlNode child = (XmlNode)enumChildren.Current;
					// Only element and text children are copied; comments, CDATA sections and
					// whitespace nodes are left out of every copy.
					if (child is XmlElement)
					{
						XmlElement cloned = (XmlElement)child.CloneNode(true);
						// get NAME attribute from the cloned element
						// get new names from 'newNames' array
						XmlAttribute cloneNameAttribute = cloned.Attributes["NAME", LanrodexXmlSerializer.NameSpaceUri];
						if (cloneNameAttribute != null)
						{
							// The NAME value is the key into newNamesMap and the copy index picks
							// the replacement, so copy 1 of a child named "Qty" takes the second
							// name in the "Qty" list.
							ArrayList newNames = (ArrayList)newNamesMap[cloneNameAttribute.Value];
							if (newNames != null)
							{
								cloneNameAttribute.Value = (string)newNames[baseCopyIndex];
							}
							else
							{
								// even if we don't find the name structure table
								// we need to rename the cloned node, because it can
								// be a parent node of other fieldset elements.
								for(int suffix = 1;;suffix++)
								{
									// The lowest free numeric suffix is chosen; usedNames lives
									// across all copies and compares upper-cased names, so "Box"
									// becomes "Box1" in the first copy and "Box2" in the second,
									// and a later "box" would continue at "box3".
									string suffixedName = cloneNameAttribute.Value.ToUpper(System.Globalization.CultureInfo.InvariantCulture)+suffix;
									if (usedNames.Contains(suffixedName))
									{
										continue;
									}
									else
									{
										cloneNameAttribute.Value = cloneNameAttribute.Value + suffix;
										usedNames.Add(suffixedName, "1");
										break;
									}
								}
							}
						}
						if (groupNode != null)
						{
							groupNode.AppendChild(cloned);
						}
						else
						{
							result.Add(cloned);
						}
					}
					else if (child is XmlText)
					{
						XmlText cloned = (XmlText)child.CloneNode(true);
						if (groupNode != null)
						{
							groupNode.AppendChild(cloned);
						}
						else
						{
							result.Add(cloned);
						}
					}
				}
			}
			return result;
		}

        public static XmlElement SplitForEachV2(XmlElement forEachNode, ArrayList prefixSuffixArrayList)
        {
            if (prefixSuffixArrayList.Count == 0) return null;

            string prefix = "";
            string suffix = "";
            XmlElement forEachX = forEachNode.OwnerDocument.CreateElement(
                            forEachNode.Prefix, "GROUP", forEachNode.NamespaceURI);
            XmlAttribute forEachXNameAttribute = forEachNode.OwnerDocument.CreateAttribute(
                forEachNode.Prefix, "NAME", forEachNode.NamespaceURI);
            // forEachNode must carry a NAME attribute in the LanrodexXmlSerializer.NameSpaceUri
            // namespace; its value becomes the outer GROUP's NAME, and without it this access
            // fails.
            forEachXNameAttribute.Value = forEachNode.Attributes["NAME", LanrodexXmlSerializer.NameSpaceUri].Value;
            forEachX.Attributes.Append(forEachXNameAttribute);
            XmlAttribute forEachXTypeAttribute = forEachNode.OwnerDocument.CreateAttribute(
                forEachNode.Prefix, "TYPE", forEachNode.NamespaceURI);
            forEachXTypeAttribute.Value = "ForEach";
            forEachX.Attributes.Append(forEachXTypeAttribute);

            IEnumerator pairs = prefixSuffixArrayList.GetEnumerator();
            while (pairs.MoveNext())
            {
                // Each entry must be a string array; its first item names the inner GROUP and also
                // prefixes every child NAME.
                string[] pair = (string[])pairs.Current;
                // A pair of any other length abandons the whole call, discarding the outer GROUP
                // already built.
                if (pair.Length != 2) return null;
                prefix = pair[0];
                suffix = pair[1];
                XmlElement groupNode = forEachNode.OwnerDocument.CreateElement(
                    forEachNode.Prefix, "GROUP", forEachNode.NamespaceURI);
                XmlAttribute nameAttribute = forEachNode.OwnerDocument.CreateAttribute(
                    forEachNode.Prefix, "NAME", forEachNode.NamespaceURI);
                nameAttribute.Value = prefix;
                groupNode.Attributes.Append(nameAttribute);

                // The newline text nodes separate the inner groups when the result is serialized.
                forEachX.AppendChild(forEachNode.OwnerDocument.CreateTextNode("\n"));

                IEnumerator enumChildren = forEachNode.ChildNodes.GetEnumerator();
                while (enumChildren.MoveNext())
                {
                    XmlNode child = (XmlNode)enumChildren.Current;
                    if (child is XmlElement)
                    {
                        XmlElement cloned = (XmlElement)child.CloneNode(true);
                        // get NAME attribute from the cloned element
                        // get new names from 'suffix' and 'prefix'
                        XmlAttribute cloneNameAttribute = cloned.Attributes["NAME", LanrodexXmlSerializer.NameSpaceUri];
                        if (cloneNameAttribute != null)
                        {
                            // For the pair {"A_", "_1"} a child named "Qty" becomes "A_Qty_1";
                            // children without a NAME attribute are copied unchanged.
                            cloneNameAttribute.Value = prefix + cloneNameAttribute.Value + suffix;
                        }
                        groupNode.AppendChild(cloned);
                    }
                    else if (child is XmlText)
                    {
                        groupNode.AppendChild(child.CloneNode(true));
                    }
                }

                forEachX.AppendChild(groupNode);
            }

            forEachX.AppendChild(forEachNode.OwnerDocument.CreateTextNode("\n"));

            return forEachX;
        }
	}
}
