using System;
using System.Collections;
using System.Data;

namespace App.Data
{
	/// <summary>
	/// The relation between two simple rowsets made from a schema relation over the data
	/// relation of their storage tables; reverse tells that the schema's direction is opposite.
	/// </summary>
	internal class RelationLink : Relation2
	{
		private DataRelation relation;
		private bool reverse;

		internal RelationLink(Rowset parent, Rowset child, string relationName, DataRelation relation, bool reverse)
			: base(parent, child, relationName)
		{
			this.relation = relation;
			this.reverse = reverse;
		}

		/// <summary>Adds to the rowsets the columns that keep the related row indexes.</summary>
		internal void AddHookColumn() { throw new NotImplementedException(); }

		internal override void Refresh() { throw new NotImplementedException(); }
		internal override int GetParentIndex(int index) { throw new NotImplementedException(); }
		internal override int[] GetParentIndexes(int index) { throw new NotImplementedException(); }
		internal override int[] GetChildIndexes(int index) { throw new NotImplementedException(); }
		internal override void LinkItems(DataItem parent, DataItem child) { throw new NotImplementedException(); }
		internal override ICollection GetChildRows() { throw new NotImplementedException(); }
		internal override ICollection GetParentRows() { throw new NotImplementedException(); }
	}

	/// <summary>
	/// The relation between two views of a data set made from a view relation: over the data
	/// relation of the tables behind them, reached through the views' row index columns (-1 for
	/// a side that is the table itself), or, for a get-rows-event relation, with no data relation.
	/// </summary>
	internal class RelationMapping : Relation2
	{
		private DataRelation relation;
		private int parentRowIndex;
		private int childRowIndex;
		private bool parentReversed;
		private bool getRowsEvent;
		private bool oneWay;

		internal RelationMapping(Rowset parent, Rowset child, string relationName, DataRelation relation,
			int parentRowIndex, int childRowIndex, bool parentReversed, bool getRowsEvent, bool oneWay)
			: base(parent, child, relationName)
		{
			this.relation = relation;
			this.parentRowIndex = parentRowIndex;
			this.childRowIndex = childRowIndex;
			this.parentReversed = parentReversed;
			this.getRowsEvent = getRowsEvent;
			this.oneWay = oneWay;
		}

		/// <summary>Adds to the rowsets the columns that keep the related row indexes.</summary>
		internal void AddHookColumn() { throw new NotImplementedException(); }

		internal override void Refresh() { throw new NotImplementedException(); }
		internal override int GetParentIndex(int index) { throw new NotImplementedException(); }
		internal override int[] GetParentIndexes(int index) { throw new NotImplementedException(); }
		internal override int[] GetChildIndexes(int index) { throw new NotImplementedException(); }
		internal override void LinkItems(DataItem parent, DataItem child) { throw new NotImplementedException(); }
		internal override ICollection GetChildRows() { throw new NotImplementedException(); }
		internal override ICollection GetParentRows() { throw new NotImplementedException(); }
	}
}
