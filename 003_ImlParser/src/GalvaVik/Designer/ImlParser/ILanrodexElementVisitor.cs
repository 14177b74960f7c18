using System;

namespace GalvaVik.Designer.ImlParser
{
	/// <summary> Visitor over the Is-Dom; each element calls the overload for its own type.
	/// </summary>
	public interface ILanrodexElementVisitor
	{
		System.Object Visit(LanrodexRootElement toVisit);
		System.Object Visit(LanrodexMarkupElement toVisit);
		System.Object Visit(LanrodexTextElement toVisit);
	}
}
