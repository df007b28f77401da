/*
 * Deletes a library database: the base class drops it after KnowledgeLibraries removes it from the
 * knowledge master.
 */
using Connectivity.Core.DataAccess;
using Connectivity.Core.Objects;
using Connectivity.Core.Security;
using Connectivity.Core.Util;

namespace Connectivity.Core.Operations
{
	public class DeleteLibrary : DeleteBase
	{
		public DeleteLibrary(KnowledgeDatabase library) : base(library)
		{}

		protected override void RemoveFromKnowledgeMaster(KnowledgeDatabase knowledgedb)
		{
			// The "as" cast passes null if the database is not a KnowledgeLibrary.
			KnowledgeLibraries.RemoveFromKnowledgeMaster(knowledgedb as KnowledgeLibrary);
		}
	}
}
