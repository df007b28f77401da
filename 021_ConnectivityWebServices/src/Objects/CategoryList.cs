/*
 * Holds an engine category list as a plain array for XML. The constructor converts each entry with
 * Category's constructor, in index order. ToServiceObject converts them back with
 * Category.ToServiceObject, in the same order.
 */
using System;

namespace Connectivity.Web.Services.Objects
{
	/// <summary>
	/// XML form of an engine CategoryList.
	/// </summary>
	[System.Xml.Serialization.XmlType("CategoryList")]
	public class CategoryList
	{
		private Category[] m_categories;

		public CategoryList()
		{
		}

		public CategoryList(Connectivity.Content.Objects.CategoryList svcObj)
		{
			if (svcObj == null)
				throw new XmlSerializeException(typeof(Connectivity.Content.Objects.CategoryList));
			// An empty engine list gives an empty array, not null.
			m_categories = new Category[svcObj.Count];
			for (int i = 0; i < m_categories.Length; i++)
				m_categories[i] = new Category(svcObj[i]);
		}

		/// <summary>
		/// Null maps to null.
		/// </summary>
		public static Connectivity.Content.Objects.CategoryList ToServiceObject(CategoryList obj)
		{
			if (obj == null)
				return null;
			Connectivity.Content.Objects.CategoryList list = new Connectivity.Content.Objects.CategoryList();
			// A null Categories array still yields an empty engine list rather than null.
			if (obj.Categories != null)
			{
				foreach (Category category in obj.Categories)
					list.Add(Category.ToServiceObject(category));
			}
			return list;
		}

		/// <summary>
		/// XmlElement rather than XmlArray writes each Category directly under the list element,
		/// with no wrapping element.
		/// </summary>
		[System.Xml.Serialization.XmlElement("Category")]
		public Category[] Categories { get { return m_categories; } set { m_categories = value; } }
	}
}
