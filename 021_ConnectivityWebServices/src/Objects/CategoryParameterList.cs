/*
 * Collects converted category parameters in an ArrayList that serves as a staging list. The
 * constructor converts an engine list item by item, and ToArray produces the typed array that
 * Category stores. Add appends from an array, and ToServiceObject converts the items back to an
 * engine list in the same order.
 */
using System;
using System.Collections;

namespace Connectivity.Web.Services.Objects
{
	/// <summary>
	/// XML form of an engine CategoryParameterList.
	/// </summary>
	public class CategoryParameterList
	{
		/// <summary>
		/// The list is initialized at its declaration, so every constructor and Add start from an
		/// empty list.
		/// </summary>
		private ArrayList m_parameters = new ArrayList();

		public CategoryParameterList()
		{
		}

		public CategoryParameterList(Connectivity.Content.Objects.CategoryParameterList svcObj)
		{
			if (svcObj == null)
				throw new XmlSerializeException(typeof(Connectivity.Content.Objects.CategoryParameterList));
			foreach (Connectivity.Content.Objects.CategoryParameter parameter in svcObj)
				m_parameters.Add(new CategoryParameter(parameter));
		}

		public CategoryParameter[] ToArray()
		{
			// This builds a CategoryParameter array, which is empty when nothing was added.
			return (CategoryParameter[])m_parameters.ToArray(typeof(CategoryParameter));
		}

		public void Add(CategoryParameter[] parameters)
		{
			// A null array is ignored. AddRange appends in order and keeps duplicates.
			if (parameters != null)
				m_parameters.AddRange(parameters);
		}

		/// <summary>
		/// Null maps to null.
		/// </summary>
		public static Connectivity.Content.Objects.CategoryParameterList ToServiceObject(CategoryParameterList obj)
		{
			if (obj == null)
				return null;
			Connectivity.Content.Objects.CategoryParameterList list = new Connectivity.Content.Objects.CategoryParameterList();
			// The private list of obj is read directly, which is allowed because the code is
			// inside the same class.
			foreach (CategoryParameter parameter in obj.m_parameters)
				list.Add(CategoryParameter.ToServiceObject(parameter));
			return list;
		}
	}
}
