using System;
using System.Collections;

namespace GalvaVik.Designer.ImlParser
{
	/// <summary> A pass over the token list, such as case normalisation, applied before the
	/// Is-Dom is built.
	/// </summary>
	public interface IImlTokenFilter
	{
		IList Apply(IList tokenList);
	}
}
