// Stand-in for the BOM extractor (Connectivity.BOM: extraction templates and the extractor service, which is not in the repo): it has no templates.
using System;
using Connectivity.Proxies.Utils;

namespace Connectivity.BOM.BOMInterfaces
{
	/// <summary>A template the extractor fills a BOM and title block from.</summary>
	public interface IExtractionTemplate
	{
		string Name { get; }
		string Id { get; }
		string Description { get; }
	}
}

namespace Connectivity.BOM.BOMBuilderTools
{
	using Connectivity.BOM.BOMInterfaces;

	/// <summary>The extractor of a signed-in session. No extractor service exists here, so it offers no templates.</summary>
	public class BOMExtractor
	{
		private readonly SecurityContext m_securityContext;

		private BOMExtractor(SecurityContext securityContext)
		{
			m_securityContext = securityContext;
		}

		public static BOMExtractor Start(object owner, SecurityContext securityContext)
		{
			return new BOMExtractor(securityContext);
		}

		public object GetAvailableTemplates(bool refresh)
		{
			return new IExtractionTemplate[0];
		}
	}
}
