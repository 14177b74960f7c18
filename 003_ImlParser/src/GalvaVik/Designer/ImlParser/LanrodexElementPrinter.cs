using System;

namespace GalvaVik.Designer.ImlParser
{
	/// <summary> Class to verify an Is-Dom structure by accepting it as a visitor.
	/// 
	/// This class generates quite verbose print-format output about the structure of
	/// an Is-Dom structure. It acts as an example for how to use the visitor pattern
	/// to work with the Is-Dom.
	/// 
	/// </summary>
	/// <seealso cref="ILanrodexElementVisitor">
	/// </seealso>
	/// <seealso cref="LanrodexElement">
	/// </seealso>
	/// <seealso cref="LanrodexRootElement">
	/// </seealso>
	/// <seealso cref="LanrodexTextElement">
	/// </seealso>
	/// <seealso cref="LanrodexMarkupElement">
	/// </seealso>
	/// <seealso cref="LanrodexElementFactory">
	/// </seealso>
	public class LanrodexElementPrinter:ILanrodexElementVisitor
	{
		/// <summary> Visit an Is-Dom root element to printing its structure out.
		/// 
		/// </summary>
		/// <param name="toVisit">
		/// </param>
		public System.Object Visit(LanrodexRootElement toVisit)
		{
			// Print
			System.Console.Out.WriteLine("Begin document, children as follows:");
			// Loop over top-level elements and accept as visitor. The top-level elements
			// may be text elements or markup elements, and the visit methods are selected
			// automatically, due to .NET's dynamic dispatch.
			System.Collections.IEnumerator iter = toVisit.GetTopLevelElements().GetEnumerator();
			while (iter.MoveNext())
			{
				LanrodexElement ele = (LanrodexElement) iter.Current;
				ele.Accept(this);
			}
			System.Console.Out.WriteLine("End document.");
			// No meaningful return result needed, as no tree traversal actions were taken.
			return null;
		}
		
		/// <summary> Visit an Is-Dom markup element to printing its structure out.
		/// 
		/// </summary>
		/// <param name="toVisit">
		/// </param>
		public System.Object Visit(LanrodexMarkupElement toVisit)
		{
			// Handle simple or complex. Simple elements have no trailer; complex elements do
			// (including the trailer is redundant for simple elements).
			System.String kind = "Simple";
			// Simple elements print no closing "End" line.
			if (!toVisit.IsSimple())
				kind = "Begin complex";
			System.Console.Out.Write(kind + " markup element " + toVisit.GetPrefixedName());
			// If the markup element has no contents, say so. Otherwise, loop over contents.
			if (toVisit.GetImmediateChildren().Count != 0)
			{
				System.Console.Out.WriteLine(", children as follows:");
				// Loop over markup element's children and accept as visitor. The children
				// can be text elements or other markup elements, and the visit methods are
				// selected automatically, due to .NET's dynamic dispatch.
				System.Collections.IEnumerator iter = toVisit.GetImmediateChildren().GetEnumerator();
				while (iter.MoveNext())
				{
					LanrodexElement ele = (LanrodexElement) iter.Current;
					ele.Accept(this);
				}
			}
			else
				System.Console.Out.WriteLine(" with no text content.");
			// Complete the print if it's an complex element (this is a just a structural formality).
			if (!toVisit.IsSimple())
				System.Console.Out.WriteLine("End " + toVisit.GetPrefixedName() + ".");
			// No meaningful return result needed, as no tree traversal actions were taken.
			return null;
		}
		
		/// <summary> Visit an Is-Dom text element to printing its structure out.
		/// Text elements are the leaves (normally, they have no child elements) of the
		/// Is-Dom tree.
		/// 
		/// </summary>
		/// <param name="toVisit">
		/// </param>
		public virtual Object Visit(LanrodexTextElement toVisit)
		{
			// Output text for the text element, after calling a method to get the text.
			System.Console.Out.WriteLine("Text element, content as follows:");
			System.Console.Out.WriteLine(toVisit.GetText());
			// No meaningful return result needed, as no tree traversal actions were taken.
			return null;
		}
	}
}
