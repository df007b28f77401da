using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;

namespace Connectivity.Explorer.Framework
{
	/// <summary>Images shown in a column instead of its text, by the cell's text.</summary>
	public class ExplorerImageList
	{
		private readonly Hashtable m_images = new Hashtable();

		public ExplorerImageList()
		{
		}

		public void AddImage(Image image, string value)
		{
			m_images[value] = image;
		}

		public Image GetImage(string value)
		{
			return value == null ? null : m_images[value] as Image;
		}

		public void Clear()
		{
			m_images.Clear();
		}

		public int Count
		{
			get { return m_images.Count; }
		}
	}

	/// <summary>
	/// The layout of a grid: the columns shown (by property key, in order) and what is known of
	/// each column (fixed width, images, filtering and grouping).
	/// </summary>
	public class GridState
	{
		public class ColumnMetaData
		{
			public ColumnMetaData()
			{
				CanBeFiltered = true;
				CanBeGrouped = true;
			}

			public int FixedWidth { get; set; }
			public bool CanBeFiltered { get; set; }
			public bool CanBeGrouped { get; set; }
			public ExplorerImageList ExplorerImageList { get; set; }
		}

		public class GridColumnData
		{
			public enum ColumnAlignment
			{
				Near,
				Center,
				Far
			}

			public GridColumnData(string key)
			{
				Key = key;
				Width = 100;
			}

			public string Key { get; private set; }
			public ColumnAlignment Alignment { get; set; }
			public int Width { get; set; }
		}

		/// <summary>The shown columns in order.</summary>
		public class ColumnList : IEnumerable<GridColumnData>
		{
			private readonly List<GridColumnData> m_columns = new List<GridColumnData>();

			public int Count
			{
				get { return m_columns.Count; }
			}

			public GridColumnData this[int index]
			{
				get { return m_columns[index]; }
			}

			public GridColumnData Add(string key)
			{
				GridColumnData column = new GridColumnData(key);
				m_columns.Add(column);
				return column;
			}

			public GridColumnData Insert(int index, string key)
			{
				GridColumnData column = new GridColumnData(key);
				m_columns.Insert(index, column);
				return column;
			}

			public void Remove(GridColumnData column)
			{
				m_columns.Remove(column);
			}

			public void Clear()
			{
				m_columns.Clear();
			}

			/// <summary>The column of key, or null.</summary>
			public GridColumnData Find(string key)
			{
				return m_columns.Find(c => c.Key == key);
			}

			public IEnumerator<GridColumnData> GetEnumerator()
			{
				return m_columns.GetEnumerator();
			}

			IEnumerator IEnumerable.GetEnumerator()
			{
				return m_columns.GetEnumerator();
			}
		}

		private readonly ColumnList m_columns = new ColumnList();
		private readonly Hashtable m_columnSetupInfo = new Hashtable();

		public GridState()
		{
		}

		public ColumnList Columns
		{
			get { return m_columns; }
		}

		public Hashtable ColumnSetupInfo
		{
			get { return m_columnSetupInfo; }
		}

		/// <summary>Back to the default layout: no columns here; subclasses add theirs.</summary>
		public virtual void Reset()
		{
			m_columns.Clear();
		}

		/// <summary>Re-makes what depends on settings (images); nothing here.</summary>
		public virtual void ResetMetaData()
		{
		}

		protected virtual void SetDefaultColumnProperties()
		{
		}

		public ColumnMetaData GetMetaData(string key)
		{
			ColumnMetaData md = m_columnSetupInfo[key] as ColumnMetaData;
			if (md == null)
				md = AdvancedAnySearchGridState.GetStockMetaData(key);
			return md;
		}
	}

	/// <summary>The layout of the search grid, which shows objects of any type.</summary>
	public class AdvancedAnySearchGridState : GridState
	{
		private static readonly Hashtable m_stockMetaData = new Hashtable();

		/// <summary>Column metadata that any grid showing the column uses.</summary>
		public static void AddStockMetaData(object key, GridState.ColumnMetaData metaData)
		{
			m_stockMetaData[key] = metaData;
		}

		internal static ColumnMetaData GetStockMetaData(string key)
		{
			return m_stockMetaData[key] as ColumnMetaData;
		}

		public override void Reset()
		{
			base.Reset();
			foreach (DictionaryEntry entry in m_stockMetaData)
				ColumnSetupInfo[entry.Key] = entry.Value;
		}
	}
}
