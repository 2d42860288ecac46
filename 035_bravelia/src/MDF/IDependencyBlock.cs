/*
 * MDF block listing its Dependencies. createDependencies receives blocks in a dictionary keyed by
 * long.
 */
using System.Collections.Generic;

namespace bravelia.MDF
{
	public interface IDependencyBlock : IMDFBlock
	{
		List<DependencyType> Dependencies { get; }

		void createDependencies(IDictionary<long, IMDFBlock> references);
	}
}
