using System;
using System.Collections;
using System.ComponentModel;
using System.Data;
using System.Globalization;
using System.Text;
using App.Data.InternalImpl;
using App.Data.SchemaObjects;

namespace App.Data
{
	/// <summary>
	/// Writes the changes of a data set to the database: the rows of each database table that
	/// were deleted, added or modified, inside one transaction per connection, with the schema
	/// component's update hooks called before and after the update and each row.
	/// </summary>
	internal class DataSetUpdater
	{
		private const string RowNotFound = "The database record of the row was not found: it was changed or deleted meanwhile.";
		private const string RowNotLocated = "The row cannot be located in the database: no field locates it.";
		private const string RowNotRefreshed = "The row written to the database cannot be read back.";
		private const string RowErrors = "The update of a row reported errors.";

		private DiagramSession session;
		private C1SchemaDef schemaDef;
		private string diagramName;
		// Values the update set in rows ({row, column, old value}), put back if it fails.
		private ArrayList undo = new ArrayList();
		// Rows written, accepted once every connection has committed.
		private ArrayList written = new ArrayList();
		private bool stopped;

		internal DataSetUpdater(DiagramSession session, C1SchemaDef schemaDef)
		{
			this.session = session;
			this.schemaDef = schemaDef;
			diagramName = session.OwnerDiagram.Name;
		}

		/// <summary>
		/// The update: OnBeforeUpdate may stop it; OnAfterUpdate hears how it went, and the error
		/// of a failed update is raised unless that hook returns another status than ErrorsOccured.
		/// </summary>
		internal void Update()
		{
			if (schemaDef.BeforeUpdate(diagramName, session) != DataSetEventStatusEnum.Continue)
				return;
			Exception error = null;
			try
			{
				Write();
			}
			catch (Exception e)
			{
				error = e;
			}
			DataSetEventStatusEnum status = schemaDef.AfterUpdate(diagramName, session,
				error == null ? DataSetEventStatusEnum.Continue : DataSetEventStatusEnum.ErrorsOccured, error);
			if (error != null && status == DataSetEventStatusEnum.ErrorsOccured)
				System.Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(error).Throw();
		}

		/// <summary>
		/// Deletes first, child tables before their parents; then inserts and updates, parent
		/// tables before their children, so that a child row gets the key its new parent row was
		/// given by the server. On an error every transaction rolls back and the values set in
		/// the rows are put back; after the commit the rows written are accepted.
		/// </summary>
		private void Write()
		{
			RowsetSession rowsetSession = session.RowsetSession;
			ArrayList tables = OrderedTables();
			ArrayList connections = new ArrayList();
			foreach (SimpleTable2 rowset in tables)
			{
				Connection connection = ((DbTable)rowset.Entity).Connection;
				if (!connections.Contains(connection))
					connections.Add(connection);
				foreach (IEditableObject item in new ArrayList(rowset.EditingRows))
					item.EndEdit();
			}

			rowsetSession.Lock();
			bool enforceConstraints = rowsetSession.EnforceConstraints;
			ArrayList open = new ArrayList();
			try
			{
				rowsetSession.EnforceConstraints = false;
				try
				{
					foreach (Connection connection in connections)
					{
						connection.Open();
						open.Add(connection);
						if (!connection.IsHoldTransaction)
							connection.BeginTransaction();
					}
					for (int i = tables.Count - 1; i >= 0; i--)
						WriteRows((SimpleTable2)tables[i], DataRowState.Deleted);
					foreach (SimpleTable2 rowset in tables)
					{
						WriteRows(rowset, DataRowState.Added);
						WriteRows(rowset, DataRowState.Modified);
					}
					foreach (Connection connection in connections)
						connection.CommitTransaction();
				}
				catch
				{
					foreach (Connection connection in connections)
					{
						if (connection.IsHoldTransaction)
						{
							try
							{
								connection.RollbackTransaction();
							}
							catch {}
						}
					}
					for (int i = undo.Count - 1; i >= 0; i--)
					{
						object[] change = (object[])undo[i];
						((DataRow)change[0])[(int)change[1]] = change[2];
					}
					throw;
				}
				finally
				{
					foreach (Connection connection in open)
						connection.Close();
					rowsetSession.EnforceConstraints = enforceConstraints;
				}
				foreach (StorageRow row in written)
					row.AcceptChanges();
				foreach (SimpleTable2 rowset in tables)
					AcceptViewRows(rowset);
			}
			finally
			{
				rowsetSession.Unlock();
			}
			foreach (SimpleTable2 rowset in tables)
			{
				rowset.RaiseListChanged(ListChangedType.Reset, -1, ChangeSource.None, null, null, null, null);
				C1DataSet dataSet = session.DataSet;
				schemaDef.DataSet_AfterTablesAccept(session, dataSet.DataSetDef, rowset.DataTable, null);
			}
		}

		/// <summary>The rows of the table's views that stand on rows written are accepted with them.</summary>
		private void AcceptViewRows(SimpleTable2 rowset)
		{
			foreach (ChildRelation link in rowset.EditLinks)
			{
				ViewLink view = link as ViewLink;
				if (view == null)
					continue;
				foreach (StorageRow row in new ArrayList(view.ViewRowset.Storage.Rows))
				{
					if (row.RowState != DataRowState.Added && row.RowState != DataRowState.Modified)
						continue;
					object index = row[view.Index];
					if (index is int && (int)index < rowset.Items.Count && written.Contains(((DataItem)rowset.Items[(int)index]).StorageRow))
						row.AcceptChanges();
				}
			}
		}

		/// <summary>The rowsets of the data set's database tables, each after the tables its data relations make its parents.</summary>
		private ArrayList OrderedTables()
		{
			ArrayList tables = new ArrayList();
			session.OwnerDiagram.CollectTables(tables, null);
			ArrayList left = new ArrayList();
			foreach (Table table in tables)
			{
				SimpleTable2 rowset = session.GetDataTable(table) as SimpleTable2;
				DbTable dbTable = table as DbTable;
				if (rowset != null && dbTable != null && dbTable.Connection != null && dbTable.DataMode != DataModeEnum.Unbound
					&& dbTable.DbTableName.Length != 0 && !left.Contains(rowset))
					left.Add(rowset);
			}
			ArrayList ordered = new ArrayList();
			while (left.Count != 0)
			{
				SimpleTable2 next = (SimpleTable2)left[0];
				foreach (SimpleTable2 rowset in left)
				{
					bool parentLeft = false;
					foreach (DataRelation relation in rowset.Storage.ParentRelations)
					{
						if (relation.ParentTable != relation.ChildTable && left.Contains(((StorageDataTable)relation.ParentTable).Rowset))
							parentLeft = true;
					}
					if (!parentLeft)
					{
						next = rowset;
						break;
					}
				}
				left.Remove(next);
				ordered.Add(next);
			}
			return ordered;
		}

		/// <summary>Writes the table's rows in that state, unless a row hook asked to skip all remaining rows.</summary>
		private void WriteRows(SimpleTable2 rowset, DataRowState state)
		{
			foreach (StorageRow row in new ArrayList(rowset.Storage.Rows))
			{
				if (stopped)
					return;
				if (row.RowState == state)
					WriteRow(rowset, row);
			}
		}

		/// <summary>
		/// Writes one row with the command its state asks for, after OnBeforeUpdateRow (which may
		/// replace the commands, skip the row or all remaining rows); then reads back the server's
		/// identity value of a new row and refreshes the row as the table's refresh mode says.
		/// OnAfterUpdateRow hears the outcome; an error it leaves stops the update.
		/// </summary>
		private void WriteRow(SimpleTable2 rowset, StorageRow row)
		{
			DbTable table = (DbTable)rowset.Entity;
			Connection connection = table.Connection;
			DataRowState state = row.RowState;
			object insertCommand = null, deleteCommand = null, updateCommand = null, selectCommand = null;
			if (state == DataRowState.Added)
				insertCommand = InsertCommand(rowset, row, connection);
			else if (state == DataRowState.Modified)
				updateCommand = UpdateCommand(rowset, row, connection);
			else
				deleteCommand = DeleteCommand(rowset, row, connection);
			if (state != DataRowState.Deleted && table.UpdateRefreshMode != TableUpdateRefreshModeEnum.Never)
				selectCommand = SelectCommand(rowset, connection);

			C1DataRow userRow = UserRow(rowset, row);
			RowEventStatusEnum status = schemaDef.BeforeUpdateRow(session, diagramName, userRow,
				ref insertCommand, ref deleteCommand, ref updateCommand, ref selectCommand);
			if (status == RowEventStatusEnum.SkipCurrentRow)
				return;
			if (status == RowEventStatusEnum.SkipAllRemainingRows)
			{
				stopped = true;
				return;
			}

			Exception error = null;
			SqlResultStatusEnum sqlStatus = SqlResultStatusEnum.Continue;
			if (status == RowEventStatusEnum.ErrorsOccurred)
				error = new InvalidDataOperationException(RowErrors, rowset.DataTable);
			else
			{
				try
				{
					object command = state == DataRowState.Added ? insertCommand : state == DataRowState.Modified ? updateCommand : deleteCommand;
					if (command != null && Execute((IDbCommand)command, connection) == 0)
					{
						if (state != DataRowState.Deleted || !table.IgnoreDeleteError)
							throw new DBConcurrencyException(RowNotFound, null, new DataRow[] { row });
						sqlStatus = SqlResultStatusEnum.Skip;
					}
					if (state == DataRowState.Added)
						ReadIdentity(rowset, row, connection);
					if (selectCommand != null)
						Refresh(rowset, row, (IDbCommand)selectCommand, connection, table.UpdateRefreshMode);
				}
				catch (Exception e)
				{
					error = e;
					status = RowEventStatusEnum.ErrorsOccurred;
					sqlStatus = SqlResultStatusEnum.ErrorsOccurred;
				}
			}
			Exception reported = error;
			status = schemaDef.AfterUpdateRow(session, diagramName, userRow, status, ref error, ref sqlStatus,
				insertCommand, deleteCommand, updateCommand, selectCommand);
			if (error != null)
				throw error;
			if (status == RowEventStatusEnum.SkipAllRemainingRows)
				stopped = true;
			if (reported == null)
				written.Add(row);
		}

		/// <summary>Runs a command on the connection, in its transaction; the number of records it changed.</summary>
		private static int Execute(IDbCommand command, Connection connection)
		{
			if (command.Connection == null)
				command.Connection = connection.DbConnection;
			if (command.Transaction == null)
				command.Transaction = connection.Transaction;
			return command.ExecuteNonQuery();
		}

		/// <summary>The columns of the rowset's database fields.</summary>
		private static ArrayList DbColumns(SimpleTable2 rowset)
		{
			ArrayList list = new ArrayList();
			foreach (FieldDefinition column in rowset.Columns)
			{
				if (column is ColumnField && column.SchemaField is DbTableField)
					list.Add(column);
			}
			return list;
		}

		private static DbTableField DbField(ColumnField column)
		{
			return (DbTableField)column.SchemaField;
		}

		/// <summary>Whether the field's value is sent to the database: not ignored, not read-only there, not made by the server.</summary>
		private static bool IsSent(DbTableField field)
		{
			return !field.UpdateIgnore && !field.DataSourceReadOnly && !IsServerIdentity(field);
		}

		private static bool IsServerIdentity(DbTableField field)
		{
			return field.AutoIncrement == AutoIncrementEnum.Server || field.AutoIncrement == AutoIncrementEnum.ClientAndServer;
		}

		private static bool IsChanged(StorageRow row, int column)
		{
			return !DbValue(row, column).Equals(row[column, DataRowVersion.Current]);
		}

		/// <summary>
		/// The value the database holds for the row's field: the one the row was read with, or
		/// the new key value where the database passes a changed parent key to its child records
		/// itself (the relation's UpdateCascadeServer), as it did when the parent row was written.
		/// </summary>
		private static object DbValue(StorageRow row, int column)
		{
			object original = row[column, DataRowVersion.Original];
			if (row.RowState != DataRowState.Modified)
				return original;
			foreach (DataRelation relation in row.Table.ParentRelations)
			{
				SchemaDataRelation schemaRelation = relation as SchemaDataRelation;
				int position = Array.IndexOf(relation.ChildColumns, row.Table.Columns[column]);
				if (schemaRelation == null || position == -1 || !schemaRelation.SchemaRelation.UpdateCascadeServer)
					continue;
				DataRow parent = row.GetParentRow(relation);
				if (parent != null && parent.RowState == DataRowState.Modified
					&& parent[relation.ParentColumns[position], DataRowVersion.Original].Equals(original))
					return row[column];
			}
			return original;
		}

		/// <summary>INSERT INTO table (fields) VALUES (?, ...) of the row's values of the fields that are sent.</summary>
		private static IDbCommand InsertCommand(SimpleTable2 rowset, StorageRow row, Connection connection)
		{
			StringBuilder names = new StringBuilder();
			StringBuilder markers = new StringBuilder();
			ArrayList values = new ArrayList();
			foreach (ColumnField column in DbColumns(rowset))
			{
				if (!IsSent(DbField(column)))
					continue;
				if (values.Count != 0)
				{
					names.Append(", ");
					markers.Append(", ");
				}
				names.Append(connection.QuoteName(DbField(column).DbFieldName));
				markers.Append(connection.GetParameterMarker(values.Count + 1, DbField(column).DbFieldName));
				values.Add(row[column.StorageColumn]);
			}
			string sql = "INSERT INTO " + connection.QuoteName(((DbTable)rowset.Entity).DbTableName)
				+ (values.Count == 0 ? " DEFAULT VALUES" : " (" + names + ") VALUES (" + markers + ")");
			return connection.CreateCommand(sql, values);
		}

		/// <summary>
		/// UPDATE table SET the fields that are sent (those that changed, or all with UpdateSet
		/// Auto) WHERE the record is located; null when no field is to be set.
		/// </summary>
		private static IDbCommand UpdateCommand(SimpleTable2 rowset, StorageRow row, Connection connection)
		{
			StringBuilder set = new StringBuilder();
			ArrayList values = new ArrayList();
			foreach (ColumnField column in DbColumns(rowset))
			{
				DbTableField field = DbField(column);
				if (!IsSent(field) || (field.UpdateSet == FieldUpdateSetModeEnum.IfChanged && !IsChanged(row, column.StorageColumn)))
					continue;
				if (values.Count != 0)
					set.Append(", ");
				set.Append(connection.QuoteName(field.DbFieldName)).Append(" = ")
					.Append(connection.GetParameterMarker(values.Count + 1, field.DbFieldName));
				values.Add(row[column.StorageColumn]);
			}
			if (values.Count == 0)
				return null;
			string sql = "UPDATE " + connection.QuoteName(((DbTable)rowset.Entity).DbTableName) + " SET " + set
				+ " WHERE " + Locate(rowset, row, connection, values);
			return connection.CreateCommand(sql, values);
		}

		/// <summary>DELETE FROM table WHERE the record is located.</summary>
		private static IDbCommand DeleteCommand(SimpleTable2 rowset, StorageRow row, Connection connection)
		{
			ArrayList values = new ArrayList();
			string sql = "DELETE FROM " + connection.QuoteName(((DbTable)rowset.Entity).DbTableName)
				+ " WHERE " + Locate(rowset, row, connection, values);
			return connection.CreateCommand(sql, values);
		}

		/// <summary>
		/// The condition that locates the row's database record by the values it was read with:
		/// the key fields, and as the table's UpdateLocateMode says, also the fields that changed
		/// or all fields, of those whose UpdateLocate is set. Its values are added to values.
		/// </summary>
		private static string Locate(SimpleTable2 rowset, StorageRow row, Connection connection, ArrayList values)
		{
			TableUpdateLocateModeEnum mode = ((DbTable)rowset.Entity).UpdateLocateMode;
			bool deleted = row.RowState == DataRowState.Deleted;
			StringBuilder where = new StringBuilder();
			foreach (ColumnField column in DbColumns(rowset))
			{
				DbTableField field = DbField(column);
				bool located = field.PrimaryKey || field.UpdateLocate && (mode == TableUpdateLocateModeEnum.AllFields
					|| mode == TableUpdateLocateModeEnum.PrimaryKeyAndChangedFields && !deleted && IsChanged(row, column.StorageColumn));
				if (!located)
					continue;
				if (where.Length != 0)
					where.Append(" AND ");
				object value = DbValue(row, column.StorageColumn);
				where.Append(connection.QuoteName(field.DbFieldName));
				if (value == DBNull.Value)
					where.Append(" IS NULL");
				else
				{
					// A Single read from a double column equals it as the double its digits make,
					// not as the Single widened.
					if (value is float)
						value = double.Parse(((float)value).ToString("R", CultureInfo.InvariantCulture), CultureInfo.InvariantCulture);
					where.Append(" = ").Append(connection.GetParameterMarker(values.Count + 1, field.DbFieldName));
					values.Add(value);
				}
			}
			if (where.Length == 0)
				throw new InvalidDataOperationException(RowNotLocated, rowset.DataTable);
			return where.ToString();
		}

		/// <summary>
		/// SELECT the fields to refresh FROM table WHERE key fields = ?; the key values are set
		/// when it runs, after a new row got its identity value. Null when no field is refreshed.
		/// </summary>
		private static IDbCommand SelectCommand(SimpleTable2 rowset, Connection connection)
		{
			StringBuilder fields = new StringBuilder();
			StringBuilder where = new StringBuilder();
			ArrayList keys = new ArrayList();
			foreach (ColumnField column in DbColumns(rowset))
			{
				DbTableField field = DbField(column);
				if (field.UpdateRefresh)
					fields.Append(fields.Length == 0 ? "" : ", ").Append(connection.QuoteName(field.DbFieldName));
				if (field.PrimaryKey)
				{
					where.Append(keys.Count == 0 ? "" : " AND ").Append(connection.QuoteName(field.DbFieldName)).Append(" = ")
						.Append(connection.GetParameterMarker(keys.Count + 1, field.DbFieldName));
					keys.Add(DBNull.Value);
				}
			}
			if (fields.Length == 0 || keys.Count == 0)
				return null;
			return connection.CreateCommand("SELECT " + fields + " FROM " + connection.QuoteName(((DbTable)rowset.Entity).DbTableName)
				+ " WHERE " + where, keys);
		}

		/// <summary>
		/// Reads the values the server gave a new row's identity fields (the dialect's identity
		/// select) into the row, and passes a new key value to the row's child rows.
		/// </summary>
		private void ReadIdentity(SimpleTable2 rowset, StorageRow row, Connection connection)
		{
			string select = connection.SqlDialectInfo.IdentityColumnLastValueSelect;
			foreach (ColumnField column in DbColumns(rowset))
			{
				if (!IsServerIdentity(DbField(column)) || select == null || select.Trim().Length == 0)
					continue;
				IDbCommand command = connection.CreateCommand(select);
				SetValue(row, column.StorageColumn, command.ExecuteScalar());
			}
		}

		/// <summary>
		/// Reads the row's record back by its key and takes the values of the fields to refresh.
		/// A record not found (or a key not known) is an error only in refresh mode Always.
		/// </summary>
		private void Refresh(SimpleTable2 rowset, StorageRow row, IDbCommand command, Connection connection, TableUpdateRefreshModeEnum mode)
		{
			ArrayList refreshed = new ArrayList();
			int key = 0;
			bool known = true;
			foreach (ColumnField column in DbColumns(rowset))
			{
				if (DbField(column).UpdateRefresh)
					refreshed.Add(column);
				if (DbField(column).PrimaryKey && key < command.Parameters.Count)
				{
					object value = row[column.StorageColumn];
					known &= value != DBNull.Value;
					((IDataParameter)command.Parameters[key++]).Value = value;
				}
			}
			object[] values = null;
			if (known)
			{
				if (command.Connection == null)
					command.Connection = connection.DbConnection;
				command.Transaction = connection.Transaction;
				using (IDataReader reader = command.ExecuteReader())
				{
					if (reader.Read())
					{
						values = new object[reader.FieldCount];
						reader.GetValues(values);
					}
				}
			}
			if (values == null)
			{
				if (mode == TableUpdateRefreshModeEnum.Always)
					throw new DBConcurrencyException(RowNotRefreshed, null, new DataRow[] { row });
				return;
			}
			for (int i = 0; i < refreshed.Count && i < values.Length; i++)
				SetValue(row, ((ColumnField)refreshed[i]).StorageColumn, values[i]);
		}

		/// <summary>
		/// Sets a value the database gave the row, keeping the old one to put back if the update
		/// fails; a key value that changes is passed to the child rows that held the old one.
		/// </summary>
		private void SetValue(StorageRow row, int column, object value)
		{
			object old = row[column];
			DataColumn dataColumn = row.Table.Columns[column];
			if (value == null)
				value = DBNull.Value;
			else if (value != DBNull.Value && value.GetType() != dataColumn.DataType && value is IConvertible)
				value = Convert.ChangeType(value, dataColumn.DataType, CultureInfo.InvariantCulture);
			if (old.Equals(value))
				return;
			ArrayList children = new ArrayList();
			foreach (DataRelation relation in row.Table.ChildRelations)
			{
				int position = Array.IndexOf(relation.ParentColumns, dataColumn);
				if (position == -1)
					continue;
				foreach (DataRow child in row.GetChildRows(relation))
					children.Add(new object[] { child, relation.ChildColumns[position].Ordinal });
			}
			undo.Add(new object[] { row, column, old });
			row[column] = value;
			foreach (object[] child in children)
			{
				DataRow childRow = (DataRow)child[0];
				int childColumn = (int)child[1];
				if (childRow.RowState != DataRowState.Deleted && childRow[childColumn].Equals(old))
				{
					undo.Add(new object[] { childRow, childColumn, old });
					childRow[childColumn] = value;
				}
			}
		}

		/// <summary>The row's C1DataRow: that of its item in the rowset; a deleted row, which has left the rowset's items, gets one of its own.</summary>
		private static C1DataRow UserRow(SimpleTable2 rowset, StorageRow row)
		{
			foreach (DataItem item in rowset.Items)
			{
				if (item.StorageRow == row)
					return item.UserRow;
			}
			C1DataRow userRow = rowset.rowPrototype.Clone();
			userRow.ItemHandle = new SimpleTableRow(rowset, row, userRow);
			return userRow;
		}
	}
}
