using System;
using System.Collections;

namespace App.Data
{
	/// <summary>
	/// One node of the relation tree of a composite rowset: the owner rowset (OwnerRowset) stores in its
	/// column Index the position of its row in ChildRowset, the two being joined by the
	/// DataRelation (StorageRelation). Child nodes (Children) join further tables to ChildRowset.
	/// </summary>
	internal class RelationNode : RowsetReference
	{
		/// <summary>The relation between the storage tables of the owner and of ChildRowset.</summary>
		internal System.Data.DataRelation StorageRelation;
		/// <summary>The child nodes.</summary>
		internal ArrayList Children = new ArrayList();
		/// <summary>The node whose referenced rows this node starts from.</summary>
		internal RelationNode ParentNode;
		/// <summary>The name of the relation.</summary>
		internal string RelationName;
		/// <summary>Whether rows may be added to or deleted from ChildRowset through this node.</summary>
		internal bool AllowAddDelete = true;
		protected App.Data.SchemaObjects.TableView entity;
		private ParentRelationNode nextNode;

		internal RelationNode(Rowset ownerRowset, Rowset referencedRowset, App.Data.SchemaObjects.TableView entity,
			int rowNoOrdinal, System.Data.DataRelation referencedRelation)
			: base(ownerRowset, referencedRowset, rowNoOrdinal)
		{
			this.entity = entity;
			StorageRelation = referencedRelation;
		}

		/// <summary>
		/// Adds a child node; a parent relation node also goes to the end of the chain of parent
		/// relation nodes that starts at the root of the tree.
		/// </summary>
		internal void AddChild(RelationNode node)
		{
			Children.Add(node);
			node.ParentNode = this;
			ParentRelationNode chained = node as ParentRelationNode;
			if (chained == null)
				return;
			RelationNode tail = this;
			while (tail.ParentNode != null)
				tail = tail.ParentNode;
			while (tail.nextNode != null)
				tail = tail.nextNode;
			tail.nextNode = chained;
		}

		/// <summary>The child node at the index.</summary>
		internal RelationNode GetChild(int index)
		{
			return (RelationNode)Children[index];
		}

		/// <summary>The number of child nodes.</summary>
		internal int ChildCount
		{
			get { return Children.Count; }
		}

		/// <summary>
		/// The next parent relation node down the chain from the root, or null at the leaf, whose
		/// table rows stand one to one for the rows of the composite.
		/// </summary>
		internal ParentRelationNode NextNode()
		{
			return nextNode;
		}

		/// <summary>The node of this subtree that references the rowset, or null.</summary>
		internal RelationNode FindNodeFor(Rowset rowset)
		{
			if (ChildRowset == rowset)
				return this;
			foreach (RelationNode child in Children)
			{
				RelationNode found = child.FindNodeFor(rowset);
				if (found != null)
					return found;
			}
			return null;
		}

		/// <summary>The referenced item of the owner's row, or null.</summary>
		internal DataItem GetReferencedItem(int rowIndex)
		{
			return FindSlaveItem(rowIndex);
		}

		/// <summary>The name of the table view this node joins.</summary>
		internal string EntityName
		{
			get { return entity == null ? null : entity.Name; }
		}

		/// <summary>Whether the node stands for no table view of its own.</summary>
		internal bool IsFakeEntity
		{
			get { return entity == null; }
		}

		/// <summary>Collects the owner rows that refer to the given row of ChildRowset.</summary>
		internal void CollectReferringRows(ArrayList candidates, int tableIndex)
		{
			for (int i = 0; i < OwnerRowset.Items.Count; i++)
			{
				if (GetChildIndex(i) == tableIndex)
					candidates.Add(i);
			}
		}

		/// <summary>The index of the first owner row (a row of the composite and of its view) that refers to the given row of ChildRowset, or -1.</summary>
		internal int FindReferringRow(int rowIndex)
		{
			ArrayList candidates = new ArrayList();
			CollectReferringRows(candidates, rowIndex);
			return candidates.Count == 0 ? -1 : (int)candidates[0];
		}

		/// <summary>
		/// A new row of the owner refers to a new row of ChildRowset, made for it; that row's add
		/// is finished by the owner's commit (ResolveChildRow), not on its own.
		/// </summary>
		internal override void AttachRow(StorageRow row)
		{
			DataItem item = childRowset.AddNewItem();
			item.IsAddNewDeferred = true;
			row[Index] = item.RowIndex;
		}

		/// <summary>The stamp of the referenced data: here ChildRowset's change stamp.</summary>
		internal virtual long ComputeTimestamp(int rowIndex)
		{
			return ChildRowset.ChangeStamp;
		}

		/// <summary>Passes the key values of a new owner row on to the child nodes, from the referenced row.</summary>
		internal virtual void PropagateValues(int rowIndex, StorageRow childRow)
		{
			DataItem referencedItem = GetReferencedItem(rowIndex);
			foreach (RelationNode node in Children)
				node.PropagateValues(rowIndex, referencedItem == null ? null : referencedItem.StorageRow);
		}

		/// <summary>Passes the commit of a new owner row on to the child nodes, with the referenced row.</summary>
		internal virtual void ResolveChildRow(int rowIndex, StorageRow childRow)
		{
			DataItem referencedItem = GetReferencedItem(rowIndex);
			foreach (RelationNode node in Children)
				node.ResolveChildRow(rowIndex, referencedItem == null ? null : referencedItem.StorageRow);
		}
	}

	/// <summary>
	/// The root node of a composite view's relation tree: the view's rows map one to one to
	/// the rows of the composite rowset.
	/// </summary>
	internal class ViewRootNode : RelationNode
	{
		internal ViewRootNode(Rowset ownerRowset, Rowset referencedRowset, App.Data.SchemaObjects.TableView entity)
			: base(ownerRowset, referencedRowset, entity, -1, null)
		{
		}

		/// <summary>The new row is also the composite rowset's: each of its relation nodes attaches to it.</summary>
		internal override void AttachRow(StorageRow row)
		{
			foreach (ChildRelation link in childRowset.ChildLinks)
				link.AttachRow(row);
		}

		/// <summary>The row of the composite rowset at the same position.</summary>
		internal override int GetChildIndex(int rowIndex)
		{
			return rowIndex < childRowset.Items.Count ? rowIndex : -1;
		}
	}
}
