namespace C1.Data.Express
{
	using System;
	using System.Collections;
	using App.Data.SchemaObjects;

	/// <summary>
	/// A relation between two tables of an express connection: a relation of the schema, joining
	/// fields of the parent table to fields of the child table, and its view relation in the data
	/// set definition.
	/// </summary>
	public class C1ExpressRelation
	{
		private C1ExpressConnection connection;
		private string schemaRelName;
		private string parentName;
		private string childName;
		private bool newlyAdded;

		internal C1ExpressRelation(C1ExpressConnection conn, string schemaRelName, string parentName, string childName)
		{
			this.connection = conn;
			this.schemaRelName = schemaRelName;
			this.parentName = parentName;
			this.childName = childName;
		}

		/// <summary>The relation's name (that of its schema relation and view relation).</summary>
		public string Name
		{
			get { return schemaRelName; }
		}

		public C1ExpressTable ParentTable
		{
			get { return connection.FindTable(parentName); }
		}

		public C1ExpressTable ChildTable
		{
			get { return connection.FindTable(childName); }
		}

		internal string ParentTableName
		{
			get { return parentName; }
		}

		internal string ChildTableName
		{
			get { return childName; }
		}

		/// <summary>Set while a designer has added the relation and not yet committed it.</summary>
		internal bool NewlyAdded
		{
			get { return newlyAdded; }
			set { newlyAdded = value; }
		}

		internal SimpleRelation SchemaRelation
		{
			get { return (SimpleRelation)connection.Schema.Relations[schemaRelName]; }
		}

		internal ViewRelation ViewRelation
		{
			get
			{
				foreach (ViewRelation viewRelation in connection.DataSetDef.ViewRelations)
				{
					if (viewRelation.Relation == SchemaRelation)
						return viewRelation;
				}
				return null;
			}
		}

		/// <summary>
		/// The table names are read again from the view relation, and the relation and its view
		/// relation are named after them (parent_child, made unique).
		/// </summary>
		internal void RefreshSchemaRelName()
		{
			ViewRelation viewRelation = ViewRelation;
			parentName = viewRelation.ParentName;
			childName = viewRelation.ChildName;
			schemaRelName = Schema.GetUniqueName(connection.Schema.Relations, ExpressStrings.NewRelationPrefix,
				parentName + "_" + childName, viewRelation.Relation);
			viewRelation.Relation.Name = schemaRelName;
			viewRelation.Name = schemaRelName;
		}
	}

	/// <summary>The relations of an express connection.</summary>
	public class C1ExpressRelationCollection : CollectionBase
	{
		private C1ExpressConnection connection;

		internal C1ExpressRelationCollection(C1ExpressConnection connection)
		{
			this.connection = connection;
		}

		public C1ExpressRelation this[int index]
		{
			get { return (C1ExpressRelation)List[index]; }
		}

		/// <summary>
		/// Adds a relation: parentFields and childFields name the joined fields of each table, in
		/// the same order, separated by commas.
		/// </summary>
		public C1ExpressRelation Add(C1ExpressTable parentTable, C1ExpressTable childTable, string parentFields, string childFields)
		{
			if (parentTable.ExpressConnection != connection || childTable.ExpressConnection != connection)
				throw new Exception(ExpressStrings.TableFromOtherConnectionMessage);
			string[] parentNames = parentFields.Split(',');
			string[] childNames = childFields.Split(',');
			if (parentNames.Length != childNames.Length)
				throw new ArgumentException(ExpressStrings.InvalidFieldNameMessage);
			TableField[] parentJoined = JoinedFields(parentTable, parentNames);
			TableField[] childJoined = JoinedFields(childTable, childNames);

			SimpleRelation relation = new SimpleRelation(parentTable.TableView.Table, childTable.TableView.Table);
			for (int i = 0; i < parentJoined.Length; i++)
			{
				JoinCondition join = new JoinCondition(relation.Joins);
				join.ParentField = parentJoined[i];
				join.ChildField = childJoined[i];
			}
			ViewRelation viewRelation = new ViewRelation(connection.DataSetDef, relation);
			viewRelation.Parent = parentTable.TableView;
			viewRelation.Child = childTable.TableView;
			C1ExpressRelation expressRelation = new C1ExpressRelation(connection, relation.Name, parentTable.Name, childTable.Name);
			expressRelation.RefreshSchemaRelName();
			List.Add(expressRelation);
			connection.ResetDataSet();
			return expressRelation;
		}

		/// <summary>Exchanges the places of two relations.</summary>
		internal void Swap(int idx1, int idx2)
		{
			object relation = InnerList[idx1];
			InnerList[idx1] = InnerList[idx2];
			InnerList[idx2] = relation;
		}

		/// <summary>Adds a relation whose schema objects exist already.</summary>
		internal void AddRelation(C1ExpressRelation relation)
		{
			InnerList.Add(relation);
		}

		/// <summary>Forgets the relations and leaves their schema objects.</summary>
		internal void ClearRelations()
		{
			InnerList.Clear();
		}

		protected override void OnRemove(int index, object value)
		{
			C1ExpressRelation relation = (C1ExpressRelation)value;
			connection.DataSetDef.ViewRelations.Remove(relation.ViewRelation);
			connection.Schema.Relations.Remove(relation.SchemaRelation);
			connection.ResetDataSet();
		}

		/// <summary>The table fields bound to the express fields of those names.</summary>
		private static TableField[] JoinedFields(C1ExpressTable table, string[] names)
		{
			TableField[] joined = new TableField[names.Length];
			for (int i = 0; i < names.Length; i++)
			{
				C1ExpressField field = table.Fields[names[i].Trim()];
				if (field == null || field.TableViewFieldRef.TableField == null)
					throw new ArgumentException(ExpressStrings.InvalidFieldNameMessage);
				joined[i] = field.TableViewFieldRef.TableField;
			}
			return joined;
		}
	}
}
