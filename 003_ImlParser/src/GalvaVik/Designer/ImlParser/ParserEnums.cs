using System;
using System.Xml.Serialization;

namespace GalvaVik.Designer.ImlParser
{
	/// <summary> Whether a policy's attribute must, may or must not appear on a tag.
	/// </summary>
	[XmlType(Namespace="http://www.galvavik.com/designer/")]
	public enum AttributePresenceType
	{
		Optional,
		Required,
		Prohibited
	}
	
	/// <summary> What the parser does with a tag its prefix does not list as supported:
	/// report it, or keep it as passthrough text.
	/// </summary>
	[XmlType(Namespace="http://www.galvavik.com/designer/")]
	public enum UnsupportedTagActionType
	{
		Error,
		PassThrough
	}
}
