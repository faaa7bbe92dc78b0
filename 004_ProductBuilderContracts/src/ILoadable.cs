/*
 * Load reads a product XML element and returns a list of exceptions.
 */
using System;
using System.Collections.Generic;
using System.Xml.Linq;

namespace ProductBuilder.Contracts
{
	public interface ILoadable
	{

		IList<Exception> Load(XElement ProductFile);
	}
}
