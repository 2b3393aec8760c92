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

		/// <summary>The data relation between the two storage tables.</summary>
		internal DataRelation DataRelation
		{
			get { return relation; }
		}

		/// <summary>
		/// Lets each rowset know of the other. The rows themselves stay related through the data
		/// relation of the storage tables, so no index column is needed.
		/// </summary>
		internal void AddHookColumn()
		{
			parentRowset.AddLinkedRowset(childRowset);
			childRowset.AddLinkedRowset(parentRowset);
		}

		/// <summary>Nothing is kept between calls: every call reads the data relation anew.</summary>
		internal override void Refresh() {}

		internal override int GetParentIndex(int index)
		{
			int[] indexes = GetParentIndexes(index);
			return indexes.Length == 0 ? -1 : indexes[0];
		}

		internal override int[] GetParentIndexes(int index)
		{
			return RelationRows.Related(relation, childRowset.GetDataRow(index), !reverse);
		}

		internal override int[] GetChildIndexes(int index)
		{
			return RelationRows.Related(relation, parentRowset.GetDataRow(index), reverse);
		}

		/// <summary>Gives the child row the key values of the parent row.</summary>
		internal override void LinkItems(DataItem parent, DataItem child)
		{
			RelationRows.CopyKey(relation, parent.StorageRow, child.StorageRow, reverse);
		}

		internal override ICollection GetChildRows()
		{
			return childRowset.Items;
		}

		internal override ICollection GetParentRows()
		{
			return parentRowset.Items;
		}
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

		/// <summary>The data relation between the tables behind the views; null for a get-rows-event relation.</summary>
		internal DataRelation DataRelation
		{
			get { return relation; }
		}

		/// <summary>
		/// Lets each rowset know of the other; a one-way relation only tells the parent. The row
		/// index columns the relation reads are those the views keep already.
		/// </summary>
		internal void AddHookColumn()
		{
			parentRowset.AddLinkedRowset(childRowset);
			if (!oneWay)
				childRowset.AddLinkedRowset(parentRowset);
		}

		/// <summary>Nothing is kept between calls: every call reads the views and the data relation anew.</summary>
		internal override void Refresh() {}

		internal override int GetParentIndex(int index)
		{
			int[] indexes = GetParentIndexes(index);
			return indexes.Length == 0 ? -1 : indexes[0];
		}

		internal override int[] GetParentIndexes(int index)
		{
			if (relation == null)
				return new int[0];
			StorageRow tableRow = TableRow(childRowset, childRowIndex, index, !parentReversed);
			if (tableRow == null)
				return new int[0];
			return ViewIndexes(parentRowset, parentRowIndex, RelationRows.Related(relation, tableRow, !parentReversed));
		}

		/// <summary>The rows of the child view related to the row of the parent view; none for a get-rows-event relation.</summary>
		internal override int[] GetChildIndexes(int index)
		{
			if (relation == null)
				return new int[0];
			StorageRow tableRow = TableRow(parentRowset, parentRowIndex, index, parentReversed);
			if (tableRow == null)
				return new int[0];
			return ViewIndexes(childRowset, childRowIndex, RelationRows.Related(relation, tableRow, parentReversed));
		}

		/// <summary>Gives the table row behind the child the key values of the table row behind the parent.</summary>
		internal override void LinkItems(DataItem parent, DataItem child)
		{
			StorageRow parentRow = TableRow(parentRowset, parentRowIndex, parent.RowIndex, parentReversed);
			StorageRow childRow = TableRow(childRowset, childRowIndex, child.RowIndex, !parentReversed);
			if (relation != null && parentRow != null && childRow != null)
				RelationRows.CopyKey(relation, parentRow, childRow, parentReversed);
		}

		internal override ICollection GetChildRows()
		{
			return childRowset.Items;
		}

		internal override ICollection GetParentRows()
		{
			return parentRowset.Items;
		}

		/// <summary>
		/// The row of the data relation's table behind the view row: the view's own row where the
		/// side has no row index column, else the table row whose position the column keeps.
		/// </summary>
		private StorageRow TableRow(Rowset view, int rowIndexColumn, int index, bool childSide)
		{
			StorageRow row = view.GetDataRow(index);
			if (rowIndexColumn == -1)
				return row;
			int tableIndex = RowsetReference.ReadIndex(row, rowIndexColumn);
			Rowset table = ((StorageDataTable)(childSide ? relation.ChildTable : relation.ParentTable)).Rowset;
			return tableIndex == -1 ? null : table.GetDataRow(tableIndex);
		}

		/// <summary>The positions of the view rows that stand on the table rows at the given positions, in view order.</summary>
		private static int[] ViewIndexes(Rowset view, int rowIndexColumn, int[] tableIndexes)
		{
			if (rowIndexColumn == -1)
				return tableIndexes;
			ArrayList wanted = new ArrayList(tableIndexes);
			ArrayList found = new ArrayList();
			for (int i = 0; i < view.Items.Count; i++)
			{
				if (wanted.Contains(RowsetReference.ReadIndex(view.GetDataRow(i), rowIndexColumn)))
					found.Add(i);
			}
			return (int[])found.ToArray(typeof(int));
		}
	}

	/// <summary>Reads and sets the rows a data relation relates.</summary>
	internal class RelationRows
	{
		private RelationRows() {}

		/// <summary>
		/// The positions of the live rows related to the row: its parent rows when toParent, else
		/// its child rows.
		/// </summary>
		internal static int[] Related(DataRelation relation, DataRow row, bool toParent)
		{
			if (row.RowState == DataRowState.Detached)
				return new int[0];
			DataRow[] rows = toParent ? row.GetParentRows(relation) : row.GetChildRows(relation);
			ArrayList indexes = new ArrayList();
			foreach (StorageRow related in rows)
			{
				if (related.IsLive)
					indexes.Add(related.StorageIndex);
			}
			return (int[])indexes.ToArray(typeof(int));
		}

		/// <summary>
		/// Copies the key of the relation from the parent row to the child row; reversed, the
		/// data relation runs from the child row to the parent row.
		/// </summary>
		internal static void CopyKey(DataRelation relation, DataRow parent, DataRow child, bool reversed)
		{
			DataColumn[] from = reversed ? relation.ChildColumns : relation.ParentColumns;
			DataColumn[] to = reversed ? relation.ParentColumns : relation.ChildColumns;
			for (int i = 0; i < from.Length; i++)
				child[to[i]] = parent[from[i]];
		}
	}
}
