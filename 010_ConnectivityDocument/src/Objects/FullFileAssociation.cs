/*
 * Bundles an association with the file iterations at its from and to ends, all three set once in
 * the constructor without checks and exposed read-only.
 */
using Connectivity.Core.Objects;

namespace Connectivity.Document.Objects
{
	public class FullFileAssociation
	{
		private Association m_association;
		private FileIteration m_fromFileIteration;
		private FileIteration m_toFileIteration;

		public FullFileAssociation(Association association,
			FileIteration fromFileIteration,
			FileIteration toFileIteration)
		{
			m_association = association;
			m_fromFileIteration = fromFileIteration;
			m_toFileIteration = toFileIteration;
		}

		public Association Association 
		{
			get { return m_association; }
		}

		public FileIteration FromFileIteration 
		{
			get { return m_fromFileIteration; }
		}

		public FileIteration ToFileIteration 
		{
			get { return m_toFileIteration; }
		}
	}
}
