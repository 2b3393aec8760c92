using System;
using System.Collections;

namespace App.Data
{
	/// <summary>
	/// Removes deleted rows from a rowset and updates the rowsets that reference it.
	/// </summary>
	internal class DeletedRowsRemover
	{
		//fields
		//------------------------------
		Rowset rowset;		//which rowset to be updated
		Rowset source;		//update condition
		bool withReferencingRowsets;	//update referencing rowsets

		//ctor
		//------------------------------
		/// <summary>
		/// NOTE
		///		If "rowset" and "source" are the same instance, then it means that we need to update a parent rowset
		///			that is, the function call is like "remove parent, refresh child"
		/// </summary>
		internal DeletedRowsRemover(Rowset rowset, Rowset source, bool withReferencingRowsets)
		{
			this.rowset = rowset;
			this.source = source;
			this.withReferencingRowsets = withReferencingRowsets;
		}

		//functions
		//------------------------------
		internal void RemoveDeleted()
		{
			//check if we really need to do this
			//----------------------------------------------
			bool hasDeleted = false;
			int i;
			// Stops early when every row is live, so the cost of the work below is paid only when
			// something was deleted.
			for(i = 0; i < rowset.Items.Count; i++)
			{
				DataItem item = (DataItem)rowset.Items[i];
				StorageRow row = item.StorageRow;

				if(!row.IsLive)
				{
					hasDeleted = true;
					break;
				}
			}

			if(!hasDeleted)
				return;

			//gather information
			//----------------------------------------------
			ArrayList adjusters = new ArrayList();

			if(withReferencingRowsets)
			{
				for(int m = 0; m < rowset.EditLinks.Count; m++)
				{
					RowsetReference reference = rowset.EditLinks[m] as RowsetReference;
					if(reference != null)
					{
						ReferenceIndexAdjuster adjuster = new ReferenceIndexAdjuster(reference, source);
						adjusters.Add(adjuster);

						//gather target rows for locating
						ArrayList positions = new ArrayList();

						int last = -1;
						bool unsorted = false;
						// Storage indexes of deleted rows, in item order; ShiftPositions needs
						// them in ascending order.
						for(int k = 0; k < rowset.Items.Count; k++)
						{
							DataItem candidate = (DataItem)rowset.Items[k];
							StorageRow candidateRow = candidate.StorageRow;

							if(!candidateRow.IsLive)
							{
								int position = candidateRow.StorageIndex;
								if(position > last)
									last = position;
								else
									unsorted = true;

								positions.Add(position);
							}
						}

						// sorting source records if needed
						if(unsorted)
							positions.Sort();

						// locate by current array
						adjuster.ShiftPositions(positions);
					}
				}
			}

			//reset everything 
			//-------------------------------------
			int liveCount = 0;
			// Moves live rows forward in order, so deleted rows end up at the tail.
			for(int k = 0; k < rowset.Items.Count; k++)
			{
				DataItem item = (DataItem)rowset.Items[k];
				StorageRow row = item.StorageRow;

				// move this row in front of list
				if(row.IsLive)
				{
					rowset.SetRowIndex(k, liveCount);
					liveCount++;
				}
			}

			// remove remaining items
			for(int k = rowset.Items.Count - 1; k >= 0; k--)
			{
				DataItem item = (DataItem)rowset.Items[k];
				StorageRow row = item.StorageRow;

				if(!row.IsLive)
					rowset.RemoveStorageAt(k);
			}

			//update everything
			if(withReferencingRowsets)
			{
				// Cascade deletes made by the adjusters are cleared only after this rowset is
				// compacted.
				for(int k = 0; k < adjusters.Count; k++)
				{
					ReferenceIndexAdjuster adjuster = (ReferenceIndexAdjuster)adjusters[k];
					adjuster.Commit();
				}
			}
		}
	}
}
