/*
 * Immutable description of one unit of measure: id, name, abbreviation, a float conversion value,
 * the id of a base unit, and a system flag.
 */
namespace Connectivity.Document.Objects
{
	public class UnitOfMeasure
	{
		long m_uofMID;
		string m_unitName;
		string m_abbreviation;
		float m_conversion;
		long m_baseUofMID;
		bool m_systemUofM;
		/// <summary>
		/// Stores every argument unchecked; there is no check that baseUofMID refers to an existing
		/// unit.
		/// </summary>
		public UnitOfMeasure(long uofMID, string unitName, string abbreviation, float conversion, long baseUofMID, bool systemUofM)
		{
			m_uofMID = uofMID;
			m_unitName = unitName;
			m_abbreviation = abbreviation;
			m_conversion = conversion;
			m_baseUofMID = baseUofMID;
			m_systemUofM = systemUofM;
		}
		public long UofMID { get {return m_uofMID; } }
		public string UnitName { get {return m_unitName; } }
		public string Abbreviation { get {return m_abbreviation; } }
		public float Conversion { get {return m_conversion; } }
		public long BaseUofMID { get {return m_baseUofMID; } }
		public bool SystemUofM { get {return m_systemUofM; } }
	}
}
