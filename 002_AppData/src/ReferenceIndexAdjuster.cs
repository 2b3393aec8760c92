using System.Collections;
using System.Data;

namespace App.Data
{
	/// <summary>
	/// Adjusts the references of a referencing rowset when rows of its parent rowset are removed.
	/// </summary>
	internal class ReferenceIndexAdjuster
	{
		//fields
		//----------------------------------
		RowsetReference reference;		//which reference this operation is on
		Rowset source;					//which rowset provides the removal correspondings
		ArrayList referencingRows;		//locating entries
		bool rowsDeleted;				//direct rowset deleted, should do updating of referencing rowsets

		//ctor
		//----------------------------------
		internal ReferenceIndexAdjuster(RowsetReference rowsetRef, Rowset source)
		{
			//set up fields
			reference = rowsetRef;
			this.source = source;

			//allocate enough memory for locating
			Rowset parent = rowsetRef.ChildRowset;
			Rowset referencing = rowsetRef.OwnerRowset;
			int parentItemCount = parent.Items.Count;
			int referencingItemCount = referencing.Items.Count;
			referencingRows = new ArrayList();

			// Builds one slot per parent row, each listing the referencing rows that point to it;
			// a slot stays null when nothing refers to it.
			for(int i = 0; i < parentItemCount; i++)
				referencingRows.Add(null);

			for(int i = 0; i < referencingItemCount; i++)
			{
				//get the target member that this item refers to
				int refNum = (int)referencing.GetDataRow(i)[rowsetRef.Index];
				
				// Values outside the parent range, such as -1 for a cleared link, are left out.
				if(refNum >= 0 && refNum < parentItemCount)
				{
					//make sure the entry has been created
					ArrayList target;
					if(referencingRows[refNum] == null)
					{
						target = new ArrayList();
						referencingRows[refNum] = target;
					}
					else
					{
						target = (ArrayList)referencingRows[refNum];
					}
					target.Add(i);
				}
			}
		}

		//functions
		// i.e. this function only handles referencing rowset
		//	, so we don't need to be concerned about "source" rowset type
		// 
		internal void ShiftPositions(ArrayList positions)
		{
			//the "remote" rows in "referencing" rowset
			//------------------------------------------
			int count = referencingRows.Count;

			if(positions.Count == 0 || count == 0)
				return;

			int first = (int)positions[0];
			int removed = 0;
			int lastRemoved = first;
			for(int parentIndex = first; parentIndex < count; parentIndex++)
			{
				int next;
				// positions must be sorted ascending. Example: with removed rows 2 and 5, rows
				// that point to 3 or 4 move down by 1, rows that point to 6 or later move down by
				// 2, and rows that point to 2 or 5 are cleared or deleted.
				if(parentIndex != first && removed < positions.Count - 1)
				{
					next = (int)positions[removed + 1];
					if(parentIndex == next)
					{
						removed++;
						lastRemoved = next;	// the last one to remove 
													//  in the current group
					}
				}
				bool isRemoved = (parentIndex == lastRemoved);

				if(referencingRows[parentIndex] is ArrayList)
				{
					ArrayList children = (referencingRows[parentIndex] as ArrayList);

					for(int k = 0; k < children.Count; k++)
					{
						int childIndex = (int)children[k];
						StorageRow childRow = reference.OwnerRowset.GetDataRow(childIndex);

						// delete child rows if necessary (cascade delete in this scenario)
						bool deleteRow = false;
						if(isRemoved)
						{
							// Cascade deletion happens only for plain table views or parent
							// relation nodes; other referencing rows get -1.
							if(reference.OwnerRowset is SimpleTableView)
								deleteRow = true;
							else if(reference is ParentRelationNode)
								deleteRow = true;
						}

						if(deleteRow)
						{
							RowEventSink sink = reference.OwnerRowset.Session.GetCurrentThreadContext();
							// The thread's event sink brackets the delete; the finally block
							// always runs Resume after a Suspend.
							if(sink != null) {
								sink.Suspend(reference.OwnerRowset);
							}
							try {
								Notification.RecordUndo((DataItem)reference.OwnerRowset.Items[childIndex], -2, childRow.RowState == DataRowState.Modified ? childRow.ItemArray : null);
								childRow.Delete();
							}
							finally {
								if(sink != null) {
									sink.Resume();
								}
							}
							rowsDeleted = true;
						}
						else
						{
							// A pending edit is closed before the reference is written and then
							// reopened, so the change goes into the current version.
							bool editing = childRow.HasVersion(DataRowVersion.Proposed);
							if(editing)
								childRow.EndEdit();
							childRow[reference.Index] = isRemoved ? -1 : (int)childRow[reference.Index] - removed - 1;
							if(editing)
								childRow.BeginEdit();
						}
					}
				}
			}
		}

		internal void ShiftPosition(int position)
		{
			ArrayList positions = new ArrayList();
			positions.Add(position);
			ShiftPositions(positions);
		}

		/// <summary>
		/// NOTE
		///		it need to do this cascade remove update thing only in the scenario that
		///			"parent rowset gets a row completely removed" 
		///		, so check the structure of this storage rowset instance
		///		if not, exit from this function
		/// </summary>
		internal void Commit()
		{
			//check whether notification has been done in the rowset level
			//--------------------------------------------------------------
			if(rowsDeleted)
			{
				// Deleted child rows are compacted in turn without further cascades, because
				// withReferencingRowsets is false.
				DeletedRowsRemover remover = new DeletedRowsRemover(reference.OwnerRowset, source, false);
				remover.RemoveDeleted();
			}
		}
	}
}
