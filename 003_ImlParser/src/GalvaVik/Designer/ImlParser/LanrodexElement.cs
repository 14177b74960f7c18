using System;

namespace GalvaVik.Designer.ImlParser
	{
		/// <summary> Abstract base class for all Is-Dom elements.
		/// 
		/// This class is an abstract base class for all elements in the Is-Dom,
		/// and is meant to provide common code over the various different subclasses
		/// - text elements, markup elements, and root element.
		/// </summary>
		/// <seealso cref="ImlToken">
		/// </seealso>

		public abstract class LanrodexElement
		{
			/// <summary>
			/// Double dispatch: each subclass calls the visitor overload for its own type.
			/// </summary>
			public abstract System.Object Accept(ILanrodexElementVisitor visitor);
		}
	}
