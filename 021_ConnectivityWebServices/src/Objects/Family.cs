/*
 * Carries a family id and revision id pair through XML serialization and converts it to and from
 * the content-layer Family, one at a time or as arrays.
 */
using System;
using System.Collections;

namespace Connectivity.Web.Services.Objects
{
	[System.Xml.Serialization.XmlType("Family")]
	public class Family
	{
		private Guid m_familyId;
		private Guid m_revisionId;

		public Family()
		{
		}

		public Family(Guid familyId, Guid revisionId)
		{
			m_familyId = familyId;
			m_revisionId = revisionId;
		}

		public Family(Connectivity.Content.Objects.Family svcObj)
		{
			if (svcObj == null)
				throw new XmlSerializeException(typeof(Connectivity.Content.Objects.Family));

			this.m_familyId = svcObj.FamilyId;
			this.m_revisionId = svcObj.RevisionId;
		}

		public static Connectivity.Content.Objects.Family ToServiceObject(Family obj)
		{
			if (obj == null)
				return null;
			return new Connectivity.Content.Objects.Family(obj.FamilyId, obj.RevisionId);
		}

		/// <summary>
		/// Each slot maps through ToServiceObject, so a null entry stays null at the same index;
		/// objs itself must not be null.
		/// </summary>
		public static Connectivity.Content.Objects.Family[] ToServiceArray(Family[] objs)
		{
			Connectivity.Content.Objects.Family[] ret = new Connectivity.Content.Objects.Family[objs.Length];
			for (int i = 0; i < objs.Length; i++)
			{
				ret[i] = ToServiceObject(objs[i]);
			}
			return ret;
		}

		/// <summary>
		/// Copies only FamilyId and RevisionId from each DerivedFamily into a new web Family; a
		/// null list gives null, an empty list gives an empty array, and any element of another
		/// type fails the cast.
		/// </summary>
		public static Family[] ToServiceArrayFromDerived(ArrayList list)
		{
			if (list == null)
				return null;

			Family[] svcArray = new Family[list.Count];

			int i = 0;
			foreach (Connectivity.Content.Objects.DerivedFamily der in list)
				svcArray[i++] = new Family(der.FamilyId, der.RevisionId);

			return svcArray;
		} 
		

		/// <summary>
		/// Unlike ToServiceArray, a null element throws XmlSerializeException from the converting
		/// constructor.
		/// </summary>
		public static Family[] ToArray(Connectivity.Content.Objects.Family[] svcObjs) 
		{
			Family[] ret = new Family[svcObjs.Length];
			for (int i = 0; i < svcObjs.Length; i++)
				ret[i] = new Family(svcObjs[i]);
			return ret;
		}
		[System.Xml.Serialization.XmlAttribute(AttributeName="FamilyId")]
		public Guid FamilyId { get { return m_familyId; } set { m_familyId = value; } }

		[System.Xml.Serialization.XmlAttribute(AttributeName="RevisionId")]
		public Guid RevisionId { get { return m_revisionId; } set { m_revisionId = value; } }
	}
}
