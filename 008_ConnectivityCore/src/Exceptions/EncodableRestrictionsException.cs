/*
 * Defines a restriction record (a code, the id of the offending master and free-form parameters)
 * and a list-backed collection of them. Restriction orders by Code, then by OffendingMasterId.
 * Restrictions.Add ignores an instance it already holds.
 */
using System;
using System.Collections;
using System.Resources;

namespace Connectivity.Core.Exceptions
{
	[Serializable]
	public class Restriction : IComparable
	{
		public long Code = 0;
		public long OffendingMasterId = 0;
		public object[] Parameters = new object[]{};
		/// <summary>
		/// A null paramList leaves Parameters as the empty array, so readers can loop over it
		/// without a null check.
		/// </summary>
		public Restriction(long code, long offendingMasterId, params object[] paramList)
		{
			Code = code;
			OffendingMasterId = offendingMasterId;
			if (paramList != null)
				Parameters = paramList;
		}
		/// <summary>
		/// Orders by Code first and OffendingMasterId second, so code 2 with id 9 sorts before code
		/// 3 with id 1. obj must be a Restriction or the cast throws.
		/// </summary>
		public int CompareTo(object obj)
		{
			Restriction rest = (Restriction)obj;
			if (Code.CompareTo(rest.Code) != 0)
				return Code.CompareTo(rest.Code);
			if (OffendingMasterId.CompareTo(rest.OffendingMasterId) != 0)
				return OffendingMasterId.CompareTo(rest.OffendingMasterId);
			return 0;
		}
	}
	[Serializable]
	public class Restrictions : IEnumerable
	{
		private ArrayList m_restrictions = new ArrayList();
		public Restriction this[int index] 
		{
			get { return (Restriction)m_restrictions[index]; }
			set { m_restrictions[index] = value;}
		}
		/// <summary>
		/// Uses Equals, which Restriction doesn't override, so only the same instance matches. Two
		/// separate Restrictions with equal Code and id are both added.
		/// </summary>
		public bool Contains(Restriction test)
		{
			foreach (Restriction rest in m_restrictions)
			{
				if (rest.Equals(test))
					return true;
			}
			return false;
		}
		public void Add(Restriction restriction)
		{
			if (!Contains(restriction))
				m_restrictions.Add(restriction);
		}
		public void Add(Restrictions restrictions)
		{
			foreach (Restriction rest in restrictions)
			{
				Add(rest);
			}
		}
		public void Remove(Restriction restriction)
		{
			m_restrictions.Remove(restriction);
		}
		public void RemoveAt(int index)
		{
			m_restrictions.RemoveAt(index);
		}
		public long Count
		{
			get { return m_restrictions.Count; }
		}

		#region IEnumerable Members

		public IEnumerator GetEnumerator()
		{
			return m_restrictions.GetEnumerator();
		}

		#endregion

	}
}
