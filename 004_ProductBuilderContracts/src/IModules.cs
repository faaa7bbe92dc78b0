/*
 * A list of modules that also carries its own integer Value.
 */
using System.Collections.Generic;

namespace ProductBuilder.Contracts
{
	public interface IModules : IList<IModule>
	{
		int Value { get; }
	}
}
