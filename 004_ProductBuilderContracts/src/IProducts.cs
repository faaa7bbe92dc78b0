using System.Collections.Generic;

namespace ProductBuilder.Contracts
{
	/// <summary>
	/// A list of products.
	/// </summary>
	public interface IProducts : IList<IProduct>
	{
	}
}
