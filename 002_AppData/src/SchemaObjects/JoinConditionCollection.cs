using System;
using System.Collections;
using System.ComponentModel;
using App.Data.Designer;

namespace App.Data.SchemaObjects
{
	/// <summary>
	/// JoinConditionCollection is a part of the SchemaObjects object model.
	/// Represents a collection of pairs of fields - one on the parent and one on the child side of the relation.
	/// </summary>
	public class JoinConditionCollection : CollectionBase
	{
		Relation _relation;
		/// <summary>
		/// Set only by the second constructor; exposed through IsClone and otherwise unused by this
		/// collection.
		/// </summary>
		bool _isClone;

		internal JoinConditionCollection(Relation owner)
		{
			_relation = owner;
		}

		internal JoinConditionCollection(Relation owner, bool isClone)
		{
			_relation = owner;
			_isClone = isClone;
		}

		/// <summary>
		/// Appends a App.Data.SchemaObjects.JoinCondition to the end of the collection.
		/// </summary>
		/// <param name="cond">JoinCondition to be added to the end of the collection.</param>
		public void Add(JoinCondition cond)
		{
			// No duplicate check; the same condition can be added twice.
			List.Add(cond);
		}

		/// <summary>
		/// Copies the collection elements to a JoinCondition array, starting at a specified index.
		/// </summary>
		/// <param name="array">Array of JoinCondition objects.</param>
		/// <param name="index">Zero-based index in <paramref name="array"/> at which copying begins.</param>
		public void CopyTo(JoinCondition[] array, int index)
		{
			List.CopyTo(array, index);
		}

		/// <summary>
		/// Inserts a App.Data.SchemaObjects.JoinCondition object into the collection at a specified index.
		/// </summary>
		/// <param name="index">Zero-based index.</param>
		/// <param name="join">JoinCondition object to insert.</param>
		public void Insert(int index, JoinCondition join)
		{
			List.Insert(index, join);
		}

		
		/// <internalonly/>
		protected override void OnInsertComplete(int index, object value)
		{
			JoinCondition join = (JoinCondition)value;
			
			// Every insert through Add or Insert marks the relation's schema modified, so
			// _relation must not be null.
			SchemaManager.SetModified(_relation.Schema);
		}

		/// <internalonly/>
		protected override void OnRemoveComplete(int index, object value)
		{
			// References to a removed condition are cleared after it leaves the list.
			SchemaManager.ResetJoinConditionRefs((JoinCondition)value);
		}

		/// <summary>
		/// Searches for the specified JoinCondition in the collection and returns the zero-based index of the first occurrence.
		/// </summary>
		/// <returns>Zero-based index of the specified <paramref name="join"/>, if located in the collection; otherwise -1.</returns>
		public int IndexOf(JoinCondition join)
		{
			return List.IndexOf(join);
		}

		/// <summary>
		/// Determines whether a specified join is in the collection.
		/// </summary>
		/// <param name="join">JoinCondition to locate in the collection.</param>
		/// <returns>true, if the JoinCondition is found in the collection; otherwise, false.</returns>
		public bool Contains(JoinCondition join)
		{
			// Compares by reference through the underlying list.
			return IndexOf(join) >= 0;
		}

		/// <summary>
		/// Removes the specified JoinCondition from the collection.
		/// </summary>
		public void Remove(JoinCondition join)
		{
			List.Remove(join);
		}

		/// <summary>
		/// Gets the relation associated with this collection of joins.
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public Relation Relation
		{
			get
			{
				return _relation;
			}
		}

		/// <summary>
		/// Gets the element (a value of JoinCondition type) at the specified index.
		/// </summary>
		public JoinCondition this[int index]
		{
			get
			{
				return ((JoinCondition)(List[index]));
			}
		}

        internal bool IsClone
        {
            get
            {
                return _isClone;
            }
        }
    }
}
