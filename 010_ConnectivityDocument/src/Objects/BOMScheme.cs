/*
 * Holds read-only settings for one BOM scheme: its id, whether it is structured or parts-only, the
 * root component id, and three boolean placement preferences. The single constructor sets every
 * field, and the class exposes the values only through getters.
 */
namespace Connectivity.Document.Objects
{
	/// <summary>
	/// BOMScheme
	/// </summary>
	public class BOMScheme
	{
		/// <summary>
		/// The explicit values 0 and 1 fix the numbers each scheme type stores as, so reordering
		/// members does not change them.
		/// </summary>
		public enum SchemeTypeEnum
		{
			Structured = 0,
			PartsOnly = 1
		}

		private SchemeTypeEnum m_schemeType;

		private bool m_inseperableAsPart;	//User Preference: Place Inseparable Children as Part
		private bool m_inseperablePromotesPurchased;	//User Preference: Promote Purchased On Inseparable Children
		private bool m_purchasedAsPart;	//User Preference: Place Purchased Children as Part

		/// <summary>
		/// These -1 initializers never survive, because the only constructor overwrites both
		/// fields.
		/// </summary>
		private long m_schemeId = -1;
		private long m_rootCompId = -1;

		/// <summary>
		/// Stores each argument as given, with no range or consistency checks.
		/// </summary>
		public BOMScheme(long schemeId, SchemeTypeEnum schemeType, long rootCompId, bool inseperableAsPart, bool inseperablePromotesPurchased, bool purchasedAsPart)
		{
			m_schemeId = schemeId;
			m_schemeType = schemeType;
			m_rootCompId = rootCompId;
			m_inseperableAsPart = inseperableAsPart;
			m_inseperablePromotesPurchased = inseperablePromotesPurchased;
			m_purchasedAsPart = purchasedAsPart;
		}

		public long SchemeId { get { return m_schemeId; } }
		public SchemeTypeEnum SchemeType { get { return m_schemeType; } }
		public long RootCompId { get { return m_rootCompId; } }
		public bool InseperableAsPart { get { return m_inseperableAsPart; } }
		public bool InseperablePromotesPurchased { get { return m_inseperablePromotesPurchased; } }
		public bool PurchasedAsPart { get { return m_purchasedAsPart; } }

	}
}
