/*
 * Carries an aspect's name, index and format strings through XML serialization and converts them
 * to and from the content-layer FamilyAspect, one at a time or from arrays and ArrayLists.
 */
using System;

namespace Connectivity.Web.Services.Objects
{
	[System.Xml.Serialization.XmlType("FamilyAspect")]
	public class FamilyAspect
	{
		private string m_aspectName;
		private string m_index;
		private string m_format;

		public FamilyAspect()
		{
		}

		public FamilyAspect(Connectivity.Content.Objects.FamilyAspect svcObj)
		{
			if (svcObj == null)
				throw new XmlSerializeException(
					typeof(Connectivity.Content.Objects.FamilyAspect));
			m_aspectName = svcObj.AspectName;
			m_index = svcObj.Index;
			m_format = svcObj.Format;
		}

		/// <summary>
		/// Passes null as the fourth constructor argument, so only the three strings held here
		/// reach the content object.
		/// </summary>
		public static Connectivity.Content.Objects.FamilyAspect ToServiceObject(FamilyAspect obj)
		{
			if (obj == null)
				return null;
			return new Connectivity.Content.Objects.FamilyAspect(obj.AspectName, obj.Index, obj.Format, null);
		}

		/// <summary>
		/// A null entry maps to null at the same index; objs itself must not be null.
		/// </summary>
		public static Connectivity.Content.Objects.FamilyAspect[] ToServiceArray(FamilyAspect[] objs)
		{
			Connectivity.Content.Objects.FamilyAspect[] ret = new Connectivity.Content.Objects.FamilyAspect[objs.Length];
			for (int i = 0; i < objs.Length; i++)
			{
				ret[i] = ToServiceObject(objs[i]);
			}
			return ret;
		}

		/// <summary>
		/// Each element goes through the converting constructor, so a null entry throws
		/// XmlSerializeException.
		/// </summary>
		public static FamilyAspect[] ToArray(Connectivity.Content.Objects.FamilyAspect[] svcObjs) 
		{
			FamilyAspect[] ret = new FamilyAspect[svcObjs.Length];
			for (int i = 0; i < svcObjs.Length; i++)
				ret[i] = new FamilyAspect(svcObjs[i]);
			return ret;
		}

		/// <summary>
		/// Works like the array overload, but each ArrayList element is cast first; an element of
		/// another type throws InvalidCastException, and an empty list gives an empty array.
		/// </summary>
		public static FamilyAspect[] ToArray(System.Collections.ArrayList svcObjArray)
		{
			FamilyAspect[] aspectArray = new FamilyAspect[svcObjArray.Count];

			for (int i = 0; i < svcObjArray.Count; i++)
			{
				Connectivity.Content.Objects.FamilyAspect f = (Connectivity.Content.Objects.FamilyAspect)svcObjArray[i];
				aspectArray[i] = new FamilyAspect(f);
			}
			return aspectArray;
		}

		[System.Xml.Serialization.XmlAttribute(AttributeName="AspectName")]
		public string AspectName { get { return m_aspectName; } set { m_aspectName = value; } }
		
		[System.Xml.Serialization.XmlAttribute(AttributeName="Index")]
		public string Index { get { return m_index; } set { m_index = value; } }

		[System.Xml.Serialization.XmlAttribute(AttributeName="Format")]
		public string Format { get { return m_format; } set { m_format = value; } }
	}
}
