/*
 * Holds one join description: a joined table and column matched to a column of a source table,
 * with optional extra column pairs and a join kind. Equality and hashing use only JoinTable,
 * JoinColumn, SourceTableId and SourceColumn. Instances that differ only in Identifier, aliases,
 * join kind or extra pairs therefore count as equal and collapse into one entry in hashed
 * collections.
 */
using System;
using System.Collections.Generic;

namespace Connectivity.Core.Objects
{
	/// Wrapper Object for the IDPropertyMap Record
	public class KnowledgeData
	{
        /// <summary>
        /// Values count from zero in declaration order, so Inner is 0 and FullOuter is 3.
        /// </summary>
        public enum JoinType : int { Inner, LeftOuter, RightOuter, FullOuter }

		public long Identifier;
		public string JoinTable = string.Empty;
		public string JoinTableAlias = string.Empty;
		public string JoinColumn = string.Empty;
		public long SourceTableId;
        public string SourceTableAlias = string.Empty;
		public string SourceColumn = string.Empty;
        public KnowledgeData.JoinType JoinTableType;
        public List<ColumnPair> ColumnPairs = new List<ColumnPair>();

		public KnowledgeData(){}

		public KnowledgeData(long id, string joinTable, string joinTableAlias, string joinColumn, long sourceTableId, string sourceTableAlias, string sourceColumn, KnowledgeData.JoinType joinType)
		{
			this.Identifier = id;
			this.JoinTable = joinTable;
            this.JoinTableAlias = joinTableAlias;
			this.JoinColumn = joinColumn;
			this.SourceTableId = sourceTableId;
            this.SourceTableAlias = sourceTableAlias;
			this.SourceColumn = sourceColumn;
            this.JoinTableType = joinType;
		}

		public struct ColumnPair
		{
			public string JoinColumn;
			public string SourceColumn;
		}
		/// <summary>
		/// ColumnPair is a struct, so the list keeps its own copy, and each call appends even when
		/// the same pair is already present.
		/// </summary>
		public void AddAdditionalJoinColumn(string joinColumn, string sourceColumn)
		{
			ColumnPair pair = new ColumnPair();
			pair.JoinColumn = joinColumn;
			pair.SourceColumn = sourceColumn;
			this.ColumnPairs.Add(pair);
		}

		public override bool Equals(object obj)
		{
			KnowledgeData item = obj as KnowledgeData;
			if (item == null)
				return false;
			else
				return ((item.JoinTable == this.JoinTable) &&
					(item.JoinColumn == this.JoinColumn) &&
					(item.SourceTableId== this.SourceTableId) &&
					(item.SourceColumn == this.SourceColumn));
		}

		public override int GetHashCode()
		{
			unchecked
			{
				// Folds in the same four fields Equals compares, as hash * 31 + field; a null
				// string adds 0, and unchecked lets the product wrap instead of throwing on
				// overflow.
				int hash = 17;
				hash = hash * 31 + (this.JoinTable == null ? 0 : this.JoinTable.GetHashCode());
				hash = hash * 31 + (this.JoinColumn == null ? 0 : this.JoinColumn.GetHashCode());
				hash = hash * 31 + this.SourceTableId.GetHashCode();
				hash = hash * 31 + (this.SourceColumn == null ? 0 : this.SourceColumn.GetHashCode());
				return hash;
			}
		}
	}
}
