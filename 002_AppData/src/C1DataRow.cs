using System;
using System.ComponentModel;
using App.Data.SchemaObjects;
using System.Data;
using C1.Util.Localization;
using System.Collections;

namespace App.Data
{
	/// <summary>
	/// Объект, который выдается при переборе записей в объекте <see cref="C1DataTable"/> с помощью <see cref="C1DataRowCollection"/>.
	/// Также этот объект выдается при обращении к записям с помощью описанных в <see cref="C1DataRow"/> методов <see cref="GetParentRow()"/> и <see cref="GetChildRows()"/>.
	/// </summary>
	public class C1DataRow : ICustomTypeDescriptor, IEditableObject, IDataErrorInfo
	{
		DataItem m_dataItem;
		object m_extendedData;

		/// <summary>
		/// Создает поверхностную копию записи.
		/// </summary>
		/// <returns>
		/// Метод возвращает копию C1DataRow
		/// </returns>
		protected internal virtual C1DataRow Clone()
		{
			// This is a shallow copy. The clone shares the same DataItem and ExtendedData object
			// with the original row, so changes through either one show up in both.
			return (C1DataRow)this.MemberwiseClone();
		}

		/// <summary>
		/// Возвращает объект <see cref="C1DataRow"/> по ссылке на внутренний объект <see cref="DataItem"/>
		/// </summary>
		/// <param name="dataItem">
		/// Объект <see cref="DataItem"/>, ассоциированный с записью, которую требуется получить.
		/// </param>
		/// <returns>
		/// Метод возвращает объект <see cref="C1DataRow"/>, которому соответствует <b>dataItem</b>.
		/// Если <b>dataItem</b> не является объектом <see cref="DataItem"/>, метод возвращает <b>null</b>.
		/// </returns>
		public static C1DataRow FromDataItem(object dataItem)
		{
			// Any argument that is not a DataItem, including null, gives null instead of throwing.
			DataItem di = dataItem as DataItem;
			if (di == null)
			{
				return null;
			}
			return di.UserRow;
		}

		#region ICustomTypeDescriptor

		AttributeCollection ICustomTypeDescriptor.GetAttributes()
		{
			return new AttributeCollection(new Attribute[0]);
		}

		string ICustomTypeDescriptor.GetClassName()
		{
			return null;
		}

		string ICustomTypeDescriptor.GetComponentName()
		{
			return null;
		}

		TypeConverter ICustomTypeDescriptor.GetConverter()
		{
			return null;
		}

		EventDescriptor ICustomTypeDescriptor.GetDefaultEvent()
		{
			return null;
		}

		PropertyDescriptor ICustomTypeDescriptor.GetDefaultProperty()
		{
			return null;
		}

		object ICustomTypeDescriptor.GetEditor(Type c)
		{
			return null;
		}

		EventDescriptorCollection ICustomTypeDescriptor.GetEvents()
		{
			return null;
		}

		EventDescriptorCollection ICustomTypeDescriptor.GetEvents(Attribute[] c)
		{
			return null;
		}

		/// <summary>
		/// The properties come from the rowset's item list, so every row in a rowset shows the same
		/// set of properties to data binding. Both overloads ignore the filter.
		/// </summary>
		PropertyDescriptorCollection ICustomTypeDescriptor.GetProperties()
		{
			return m_dataItem.Rowset.Items.GetItemProperties(null);
		}

		PropertyDescriptorCollection ICustomTypeDescriptor.GetProperties(Attribute[] c)
		{
			return m_dataItem.Rowset.Items.GetItemProperties(null);
		}

		/// <summary>
		/// Every property descriptor reads from and writes to this row object itself.
		/// </summary>
		object ICustomTypeDescriptor.GetPropertyOwner(PropertyDescriptor c)
		{
			return this;
		}

		#endregion

		#region IEditableObject Members

		void IEditableObject.BeginEdit()
		{
			this.BeginEdit();
		}

		void IEditableObject.EndEdit()
		{
			this.EndEdit();
		}

		void IEditableObject.CancelEdit()
		{
			this.CancelEdit();
		}
		#endregion

		#region IDataErrorInfo

		string IDataErrorInfo.Error
		{
			get
			{
				// Errors are forwarded to the DataItem, so row and field errors show up in bound
				// controls.
				return ((IDataErrorInfo)m_dataItem).Error;
			}
		}

		string IDataErrorInfo.this[string columnName]
		{
			get
			{
				return ((IDataErrorInfo)m_dataItem)[columnName];
			}
		}

		#endregion

		#region Methods

		/// <summary>
		/// Возвращает значение, указывающее на существование указанной версии записи.
		/// </summary>
		/// <param name="version">Одно из значений <see cref="DataRowVersionEnum"/>.</param>
		/// <returns>
		/// <b>true</b>, если указанная версия записи существует; в противном случае — <b>false</b>.
		/// </returns>
		[R("C1DataRow.HasVersion", "Gets a value indicating whether a specified row version exists.")]
		public bool HasVersion(DataRowVersionEnum version)
		{
			return m_dataItem.HasVersion(version);
		}

		/// <summary>
		/// Начинает операцию редактирования записи.
		/// </summary>
		[R("C1DataRow.BeginEdit", "Begins an edit operation on the row.")]
		public void BeginEdit()
		{
			m_dataItem.BeginEditCore(false);
		}

		/// <summary>
		/// Завершает операцию редактирования записи.
		/// </summary>
		[R("C1DataRow.EndEdit", "Ends the edit on the row")]
		public void EndEdit()
		{
			((IEditableObject)m_dataItem).EndEdit();
		}

		/// <summary>
		/// Вызывает отмену редактирования записи.
		/// </summary>
		[R("C1DataRow.CancelEdit", "Cancels the current edit on the row.")]
		public void CancelEdit()
		{
			((IEditableObject)m_dataItem).CancelEdit();
		}

		/// <summary>
		/// Удаляет запись.
		/// </summary>
		[R("C1DataRow.Delete", "Deletes the row.")]
		public void Delete()
		{
			m_dataItem.Delete();
		}

		/// <summary>
		/// Фиксирует все изменения, внесенные в запись.
		/// Если запись находится в режиме редактирования, редактирование предварительно завершается.
		/// </summary>
		/// <remarks>
		/// Если запись не принадлежит простой таблице или у набора записей есть связи с родительскими узлами, метод генерирует исключительную ситуацию.
		/// </remarks>
		[R("C1DataRow.AcceptChanges", "Commits all the changes made to this row since it was filled with data or the last time AcceptChanges or RejectChanges was called.")]
		public void AcceptChanges()
		{
			// Only rows whose rowset is a SimpleTable2 can commit changes. Any other rowset throws
			// before anything is changed.
			if (!(m_dataItem.Rowset is SimpleTable2))
			{
				throw new InvalidDataOperationException(ErrorMessages.ChangesAllowedOnlyForDesignerObjects);

			}
			// Accepting is refused while any edit link is a ParentRelationNode, because committing
			// one row could then leave the rows related to it out of step.
			foreach (ChildRelation relation in m_dataItem.Rowset.EditLinks)
			{
				if (relation is ParentRelationNode)
				{
					throw new InvalidDataOperationException(ErrorMessages.ChangesAreNotAllowedIfChildsExist);
				}
			}
			// A pending Proposed version means an edit is still open. That edit is ended first so
			// that its values are part of what gets accepted, not left behind as an unfinished
			// edit.
			if (m_dataItem.StorageRow.HasVersion(DataRowVersion.Proposed))
			{
				EndEdit();
			}
			m_dataItem.AcceptChanges();

			// The schema component is told only after the item has accepted its changes. If
			// AcceptChanges throws, this notification is never sent.
			C1DataSet ds = DataTable.DataSet;
			ds.SchemaDefComp.DataSet_AfterTablesAccept(ds.DiagramSession, ds.DataSetDef, DataTable, this);
		}

		/// <summary>
		/// Отменяет все изменения, внесенные в запись с тех пор, как последний раз вызывался метод <see cref="AcceptChanges"/>.
		/// </summary>
		/// <remarks>
		/// Если запись не принадлежит простой таблице или у набора записей есть связи с родительскими узлами, метод генерирует исключительную ситуацию.
		/// </remarks>
		[R("C1DataRow.RejectChanges", "Rolls back all changes made to this row since it was filled with data or the last time AcceptChanges or RejectChanges was called.")]
		public void RejectChanges()
		{
			if (!(m_dataItem.Rowset is SimpleTable2))
			{
				throw new InvalidDataOperationException(ErrorMessages.RejectChangesAllowedOnlyForDesignerObjects);
			}
			foreach (ChildRelation relation in m_dataItem.Rowset.EditLinks)
			{
				if (relation is ParentRelationNode)
				{
					throw new InvalidDataOperationException(ErrorMessages.ChangesAreNotAllowedIfNotAllChildsCollapsed);
				}
			}

			// An open edit is cancelled before the rollback so that the Proposed values are
			// dropped rather than kept on top of the restored ones.
			if (m_dataItem.StorageRow.HasVersion(DataRowVersion.Proposed))
			{
				CancelEdit(); 
			}
			m_dataItem.RejectChanges();

			// As with AcceptChanges, the schema component is told only after the rollback has
			// succeeded.
			C1DataSet ds = DataTable.DataSet;
			ds.SchemaDefComp.DataSet_AfterTablesReject(ds.DiagramSession, ds.DataSetDef, DataTable, this);
		}

		/// <summary>
		/// Обновляет значения полей в записи.
		/// </summary>
		[R("C1DataRow.Refresh", "Refreshes field values in the row.")]
		public void Refresh()
		{
			m_dataItem.Recalculate();
		}

		/// <summary>
		/// Возвращает родительскую запись для записи C1DataRow, используя заданные параметры
		/// </summary>
		/// <param name="relationName">
		/// Имя связи, как показано в схемном объекте <see cref="DataRelation"/>
		/// </param>
		/// <returns>
		/// Метод возвращает объект <see cref="C1DataRow"/>.
		/// </returns>
		[R("C1DataRow.GetParentRow", "Gets the parent row of this C1DataRow using the specified relation.")]
		public C1DataRow GetParentRow(string relationName)
		{
			// An empty relation name is passed on as it is, and FindRowset decides which relation
			// it picks.
			Rowset parentRowset = m_dataItem.Rowset.FindRowset(relationName);
			if (parentRowset == null)
			{
				throw new ArgumentException();
			}
			// An index outside the parent's items, including a negative result for no match, gives
			// null. An unknown relation name throws instead.
			int index = m_dataItem.Rowset.FindRelationIndex(relationName, m_dataItem.RowIndex);
			if (index < 0 || index >= parentRowset.Items.Count)
			{
				return null;
			}
			DataItem item = (DataItem)parentRowset.Items[index];
			return item.UserRow;
		}

		/// <summary>
		/// Возвращает родительскую запись для записи C1DataRow
		/// </summary>
		/// <returns>
		/// Метод возвращает объект <see cref="C1DataRow"/>.
		/// </returns>
		[R("C1DataRow.GetParentRow", "Gets the parent row of this C1DataRow using the specified relation.")]
		public C1DataRow GetParentRow()
		{
			// Uses an empty relation name and leaves the choice of relation to the rowset.
			return GetParentRow(string.Empty);
		}

		/// <summary>
		/// Возвращает дочерние записи для записи C1DataRow, используя заданные параметры
		/// </summary>
		/// <param name="relationName">
		/// Имя связи, как показано в схемном объекте <see cref="DataRelation"/>
		/// </param>
		/// <returns>
		/// Массив объектов <b>C1DataRow</b>.
		/// </returns>
		[R("C1DataRow.GetChildRows", "Gets the child rows of this C1DataRow using the specified relation.")]
		public C1DataRow[] GetChildRows(string relationName)
		{
			Rowset childRowset = m_dataItem.Rowset.FindRowsetByRelation(relationName);
			if (childRowset == null)
			{
				throw new ArgumentException();
			}
			// A null index array means there are no children, so an empty array is returned
			// instead of null. An unknown relation throws.
			int[] childIndexes = m_dataItem.Rowset.FindRelationIndexes(relationName, m_dataItem.RowIndex);
			if (childIndexes == null)
			{
				return new C1DataRow[0];
			}
			C1DataRow[] childRows = new C1DataRow[childIndexes.Length];
			for (int i = 0; i < childIndexes.Length; i++)
			{
				// Indexes refer to the child rowset's items. Each item is mapped back to its
				// public row object.
				childRows[i] = ((DataItem)childRowset.Items[childIndexes[i]]).UserRow;
			}
			return childRows;
		}

		/// <summary>
		/// Возвращает дочерние записи для записи C1DataRow
		/// </summary>
		/// <returns>
		/// Массив объектов <b>C1DataRow</b>.
		/// </returns>
		[R("C1DataRow.GetChildRows", "Gets the child rows of this C1DataRow using the specified relation.")]
		public C1DataRow[] GetChildRows()
		{
			// Uses an empty relation name and leaves the choice of relation to the rowset.
			return GetChildRows(string.Empty);
		}

		/// <summary>
		/// Возвращает 
		/// <b>true</b>, если в указанном поле хранится значение <b>System.DBNull</b>; в противном случае — <b>false</b>.
		/// </summary>
		/// <param name="fieldIndex">Индекс требуемого поля записи</param>
		/// <returns>
		/// <b>true</b>, если в указанном поле хранится значение <b>System.DBNull</b>; в противном случае — <b>false</b>.
		/// </returns>
		[R("C1DataRow.IsNull", "Gets a value indicating whether the specified field contains a null value in this row.")]
		public bool IsNull(int fieldIndex)
		{
			// This compares references with DBNull.Value, which has only one instance. A null
			// reference in the field therefore counts as not null.
			return this[fieldIndex] == System.Convert.DBNull;
		}

		/// <summary>
		/// Возвращает 
		/// <b>true</b>, если в указанном поле хранится значение <b>System.DBNull</b>; в противном случае — <b>false</b>.
		/// </summary>
		/// <param name="fieldName">Имя требуемого поля</param>
		/// <returns>
		/// <b>true</b>, если в указанном поле хранится значение <b>System.DBNull</b>; в противном случае — <b>false</b>.
		/// </returns>
		[R("C1DataRow.IsNull", "Gets a value indicating whether the specified field contains a null value in this row.")]
		public bool IsNull(string fieldName)
		{
			// Same reference check as the index overload. Name lookup errors come from
			// GetValueByName.
			return this[fieldName] == System.Convert.DBNull;
		}

		/// <summary>
		/// Устанавливает значение указанного поля в <b>null</b>.
		/// </summary>
		/// <param name="field">Требуемое поле записи</param>
		[R("C1DataRow.SetNull", "Sets the value of the specified field to null.")]
		public void SetNull(DataField field)
		{
			// Writes DBNull by the field's ordinal. The field is not checked to be from this
			// table, unlike in the other DataField members.
			m_dataItem.SetFieldValue(field.Ordinal, System.Convert.DBNull);
		}

		/// <summary>
		/// Очищает ошибки для записи, включая <see cref="RowError"/> и ошибки, устанавленные с помощью <see cref="SetFieldError(DataField,string)"/>.
		/// </summary>
		[R("C1DataRow.ClearErrors", "Clears the errors for the row, including the RowError and errors set with SetFieldError.")]
		public void ClearErrors()
		{
			// Field errors are cleared first, and then the row error is set to empty rather than
			// null.
			m_dataItem.ClearFieldErrors();
			m_dataItem.RowError = string.Empty;
		}

		/// <summary>
		/// Возвращает массив полей, имеющих ошибки, в строке.
		/// </summary>
		/// <returns>
		/// Массив <see cref="DataField"/>, содержащий поля, имеющие ошибки.
		/// </returns>
		[R("C1DataRow.GetFieldsInError", "Gets an array of fields that have errors in this row.")]
		public DataField[] GetFieldsInError()
		{
			ArrayList list = new ArrayList();
			foreach (FieldDefinition field in m_dataItem.Rowset.Columns)
			{
				// A field counts as having an error only when its text is not null and not empty.
				if (!ExpressionUtil.IsNullOrEmpty(field.GetError(ItemHandle)))
				{
					list.Add(field.Field);
				}
			}
			// The array is empty when no field has an error, so callers never get null.
			return (DataField[])list.ToArray(typeof(DataField));
		}

		/// <summary>
		/// Возвращает описание ошибки для поля, расположенного в записи в заданном индексе.
		/// </summary>
		/// <param name="fieldIndex">Индекс требуемого поля <see cref="DataField"/>.</param>
		/// <returns>Описание ошибки.</returns>
		[R("C1DataRow.GetFieldError", "Gets the error description for a field.")]
		public string GetFieldError(int fieldIndex)
		{
			// Indexes outside 0..Columns.Count-1 throw an ArgumentException.
			if (fieldIndex < 0 || fieldIndex >= m_dataItem.Rowset.Columns.Count)
			{
				throw new ArgumentException();
			}
			DataField field = m_dataItem.Rowset.Columns[fieldIndex].Field;
			return GetFieldError(field);
		}

		/// <summary>
		/// Возвращает описание ошибки для поля по указанному имени.
		/// </summary>
		/// <param name="fieldName">Имя требуемого поля <see cref="DataField"/>.</param>
		/// <returns>Описание ошибки.</returns>
		[R("C1DataRow.GetFieldError", "Gets the error description for a field.")]
		public string GetFieldError(string fieldName)
		{
			// FindColumnIndex returns -1 for an unknown name, and that case throws.
			int index = m_dataItem.Rowset.Columns.FindColumnIndex(fieldName);
			if (index == -1)
			{
				throw new ArgumentException();
			}
			return GetFieldError(index);
		}

		/// <summary>
		/// Возвращает описание ошибки для указанного поля.
		/// </summary>
		/// <param name="field">Объект <see cref="DataField"/>.</param>
		/// <returns>Описание ошибки.</returns>
		[R("C1DataRow.GetFieldError", "Gets the error description for a field.")]
		public string GetFieldError(DataField field)
		{
			// A field from another table would point to the wrong ordinal here, so it is rejected.
			if (field.DataTable != DataTable)
			{
				throw new ArgumentException(ErrorMessages.WrongTable);
			}
			return field.FieldDef.GetError(ItemHandle);
		}

		/// <summary>
		/// Устанавливает описание ошибки для поля, расположенного в записи по указанному индексу.
		/// </summary>
		/// <param name="fieldIndex">Индекс требуемого поля.</param>
		/// <param name="errorMsg">Сообщение об ошибке.</param>
		[R("C1DataRow.SetFieldError", "Sets the error description for a field in the row.")]
		public void SetFieldError(int fieldIndex, string errorMsg)
		{
			// The index is passed on without a range check.
			m_dataItem.SetFieldErrorText(fieldIndex, errorMsg);
		}

		/// <summary>
		/// Устанавливает описание ошибки для поля по указанному имени.
		/// </summary>
		/// <param name="fieldName">Имя требуемого поля.</param>
		/// <param name="errorMsg">Сообщение об ошибке.</param>
		[R("C1DataRow.SetFieldError", "Sets the error description for a field in the row.")]
		public void SetFieldError(string fieldName, string errorMsg)
		{
			int index = m_dataItem.Rowset.Columns.FindColumnIndex(fieldName);
			if (index == -1)
			{
				throw new ArgumentException();
			}
			m_dataItem.SetFieldErrorText(index, errorMsg);
		}

		/// <summary>
		/// Устанавливает описание ошибки для указанного поля.
		/// </summary>
		/// <param name="field">Указанное поле <see cref="DataField"/>.</param>
		/// <param name="errorMsg">Сообщение об ошибке.</param>
		[R("C1DataRow.SetFieldError", "Sets the error description for a field in the row.")]
		public void SetFieldError(DataField field, string errorMsg)
		{
			// The field must belong to this row's table, for the same reason as in GetFieldError.
			if (field.DataTable != DataTable)
			{
				throw new ArgumentException(ErrorMessages.WrongTable);
			}
			m_dataItem.SetFieldErrorText(field.Ordinal, errorMsg);
		}

		#endregion

		#region Properties

		/// <summary>
		/// Возвращает <see cref="C1DataTable"/>, к которой принадлежит эта запись.
		/// </summary>
		[R("C1DataRow.DataTable", "Gets the C1DataTable to which the row belongs.")]
		public C1DataTable DataTable
		{
			get
			{
				return m_dataItem.Rowset.DataTable;
			}
		}

		/// <summary>
		/// Возвращает или устанавливает данные, сохраненные в записи в одном из полей. 
		/// </summary>
		/// <param name="fieldIndex">Индекс требуемого поля записи</param>
		/// <returns>
		/// Метод возвращает данные в указанном поле записи.
		/// </returns>
		[R("C1DataRow.Item", "Gets or sets the data stored in the row in one of the fields.")]
		public object this[int fieldIndex]
		{
			get
			{
				return m_dataItem[fieldIndex];
			}
			set
			{
				m_dataItem[fieldIndex] = value;
			}
		}

		/// <summary>
		/// Возвращает или устанавливает данные, сохраненные в указанном поле записи.
		/// </summary>
		/// <param name="fieldName">Имя требуемого поля записи</param>
		/// <returns>
		/// Метод возвращает данные в указанном поле записи.
		/// </returns>
		[R("C1DataRow.Item", "Gets or sets the data stored in the row in one of the fields.")]
		public object this[string fieldName]
		{
			get
			{
				return m_dataItem.GetValueByName(fieldName);
			}
			set
			{
				m_dataItem.SetValueByName(fieldName, value);
			}
		}

		/// <summary>
		/// Возвращает или устанавливает данные в указанном поле записи.
		/// </summary>
		/// <param name="field">Требуемое поле записи</param>
		/// <returns>
		/// Метод возвращает данные, хранимые в указанном поле записи.
		/// </returns>
		[R("C1DataRow.Item", "Gets or sets the data stored in the row in one of the fields.")]
		public object this[DataField field]
		{
			get
			{
				// The ordinal only has meaning within the field's own table, so a field from
				// another table throws instead of reading the wrong column.
				if (field.DataTable != DataTable)
				{

					throw new ArgumentException(ErrorMessages.WrongTable);
				}
				return m_dataItem[field.Ordinal];
			}
			set
			{
				// The same table check applies before writing.
				if (field.DataTable != DataTable)
				{
					throw new ArgumentException(ErrorMessages.WrongTable);
				}
				m_dataItem[field.Ordinal] = value;
			}
		}

		/// <summary>
		/// Возвращает указанную версию данных в поле записи с заданным индексом.
		/// </summary>
		/// <param name="fieldIndex">Индекс требуемого поля записи</param>
		/// <param name="version">Требуемая версия записи</param>
		/// <returns>
		/// Данные указанной версии в поле записи.
		/// </returns>
		[R("C1DataRow.Item", "Gets or sets the data stored in the row in one of the fields.")]
		public object this[int fieldIndex, DataRowVersionEnum version]
		{
			get
			{
				return m_dataItem.GetValueByVersion(fieldIndex, version);
			}
		}

		/// <summary>
		/// Возвращает указанную версию данных в поле записи с заданным именем.
		/// </summary>
		/// <param name="fieldName">Имя требуемого поля записи</param>
		/// <param name="version">Требуемая версия записи</param>
		/// <returns>
		/// Данные указанной версии в поле записи.
		/// </returns>
		[R("C1DataRow.Item", "Gets or sets the data stored in the row in one of the fields.")]
		public object this[string fieldName, DataRowVersionEnum version]
		{
			get
			{
				return m_dataItem.GetValueByNameAndVersion(fieldName, version);
			}
		}

		/// <summary>
		/// Возвращает указанную версию данных в указанном поле записи.
		/// </summary>
		/// <param name="field">Требуемое поле записи</param>
		/// <param name="version">Требуемая версия записи</param>
		/// <returns>
		/// Данные указанной версии в поле записи.
		/// </returns>
		[R("C1DataRow.Item", "Gets or sets the data stored in the row in one of the fields.")]
		public object this[DataField field, DataRowVersionEnum version]
		{
			get
			{
				// The same table check applies before a versioned read.
				if (field.DataTable != DataTable)
				{
					throw new ArgumentException(ErrorMessages.WrongTable);
				}
				return m_dataItem.GetValueByVersion(field.Ordinal, version);
			}
		}

		/// <summary>
		/// Устанавливает или получает все значения полей записи через массив.
		/// </summary>
		[R("C1DataRow.ItemArray", "Gets or sets all of the field values for this row through an array.")]
		public object[] ItemArray
		{
			get
			{
				// The length always equals the column count, and each value is read through the
				// indexer.
				object[] itemArray = new object[m_dataItem.Rowset.Columns.Count];
				for (int i = 0; i < m_dataItem.Rowset.Columns.Count; i++)
				{
					itemArray[i] = this[i];
				}
				return itemArray;
			}
			set
			{
				// Copies only up to the shorter of the two lengths. With a shorter array, the
				// trailing fields keep their values; with a longer array, the extra elements are
				// ignored. Each element is written through the indexer, one at a time.
				for (int i = 0; i < m_dataItem.Rowset.Columns.Count && i < value.Length; i++)
				{
					this[i] = value[i];
				}
			}
		}

		/// <summary>
		/// Возвращает текущее состояние записи.
		/// </summary>
		[R("C1DataRow.RowState", "Gets the current state of the row.")]
		public DataRowStateEnum RowState
		{
			get
			{
				return m_dataItem.EditState;
			}
		}

		/// <summary>
		/// Возвращает значение, показывающее наличие ошибок в записи или в некоторых значениях ее полей.
		/// </summary>
		[R("C1DataRow.HasErrors", "Gets a value indicating whether there are errors in some of the row field values.")]
		public bool HasErrors
		{
			get
			{
				// Checks the row error first. A null or empty row error does not count as an
				// error.
				if (!ExpressionUtil.IsNullOrEmpty(m_dataItem.RowError))
				{
					return true;
				}
				foreach (FieldDefinition field in m_dataItem.Rowset.Columns)
				{
					if (!ExpressionUtil.IsNullOrEmpty(field.GetError(ItemHandle)))
					{
						return true;
					}
				}
				return false;
			}
		}

		/// <summary>
		/// Устанавливает или получает значение, содержащее свое описание ошибки записи.
		/// </summary>
		[R("C1DataRow.RowError", "Gets or sets the custom error description for a row.")]
		public string RowError
		{
			get
			{
				return m_dataItem.RowError;
			}
			set
			{
				m_dataItem.RowError = value;
			}
		}

		/// <summary>
		/// Для записи в режиме редактирования возвращает значение, указывающее, было ли изменено хотя бы одно значение записи.
		/// </summary>
		[R("C1DataRow.Modified", "For a row in edit mode, gets a value indicating whether at least one of row values has been changed.")]
		public bool Modified
		{
			get
			{
				// A null ChangedColumns list counts the same as an empty one: not modified.
				return m_dataItem.ChangedColumns != null && m_dataItem.ChangedColumns.Count > 0;
			}
		}
		#endregion

		#region Callbacks

		/// <summary>
		/// Sources run in the order of DataTable.Sources. Each one gets the value left by the one
		/// before, so a source can change the value that is stored.
		/// </summary>
		internal protected virtual void OnPreFieldChanged(int fieldNo, ref object val)
		{
			foreach (BaseDataTableSource source in DataTable.Sources)
			{
				source.OnPreFieldChanged(this, fieldNo, ref val);
			}
		}

		internal protected virtual void OnPostFieldChanged(int fieldNo, object val, object oldVal)
		{
			foreach (BaseDataTableSource source in DataTable.Sources)
			{
				source.OnPostFieldChanged(this, fieldNo, val, oldVal);
			}
		}

		internal protected virtual void OnAfterChanges()
		{
			foreach (BaseDataTableSource source in DataTable.Sources)
			{
				source.OnAfterChanges(this);
			}
		}

		internal protected virtual void OnPreBeginEdit()
		{
			foreach (BaseDataTableSource source in DataTable.Sources)
			{
				source.OnPreBeginEdit(this);
			}
		}

		internal protected virtual void OnPostBeginEdit()
		{
			foreach (BaseDataTableSource source in DataTable.Sources)
			{
				source.OnPostBeginEdit(this);
			}
		}

		internal protected virtual void OnPreEndEdit(bool modified)
		{
			foreach (BaseDataTableSource source in DataTable.Sources)
			{
				source.OnPreEndEdit(this, modified);
			}
		}

		internal protected virtual void OnPostEndEdit(bool modified)
		{
			foreach (BaseDataTableSource source in DataTable.Sources)
			{
				source.OnPostEndEdit(this, modified);
			}
		}

		internal protected virtual void OnPreCancelEdit()
		{
			foreach (BaseDataTableSource source in DataTable.Sources)
			{
				source.OnPreCancelEdit(this);
			}
		}

		internal protected virtual void OnPostCancelEdit()
		{
			foreach (BaseDataTableSource source in DataTable.Sources)
			{
				source.OnPostCancelEdit(this);
			}
		}

		internal protected virtual void OnPreEndAddNew()
		{
			foreach (BaseDataTableSource source in DataTable.Sources)
			{
				source.OnPreEndAddNew(this);
			}
		}

		internal protected virtual void OnPostEndAddNew()
		{
			foreach (BaseDataTableSource source in DataTable.Sources)
			{
				source.OnPostEndAddNew(this);
			}
		}

		internal protected virtual void OnPreFirstChange()
		{
			foreach (BaseDataTableSource source in DataTable.Sources)
			{
				source.OnPreFirstChange(this);
			}
		}

		internal protected virtual void OnPostFirstChange()
		{
			foreach (BaseDataTableSource source in DataTable.Sources)
			{
				source.OnPostFirstChange(this);
			}
		}

		internal protected virtual void OnPostAddNew(DataItem parentRow)
		{
			foreach (BaseDataTableSource source in DataTable.Sources)
			{
				// A null parent item is passed to the sources as a null parent row.
				source.OnPostAddNew(this, parentRow == null ? null : parentRow.UserRow);
			}
		}

		internal protected virtual void OnPreDelete()
		{
			foreach (BaseDataTableSource source in DataTable.Sources)
			{
				source.OnPreDelete(this);
			}
		}

		internal protected virtual void OnPostDelete(object[] values)
		{
			foreach (BaseDataTableSource source in DataTable.Sources)
			{
				source.OnPostDelete(this, values);
			}
		}

		internal protected virtual void OnGetChildRows(ref ArrayList list, string relationName)
		{
			foreach (BaseDataTableSource source in DataTable.Sources)
			{
				source.OnGetChildRows(this, ref list, relationName);
			}
		}

		/// <summary>
		/// The first source that returns a non-null row wins, and later sources are not asked. With
		/// no sources or no match, the result is null.
		/// </summary>
		internal protected virtual C1DataRow OnGetParentRow(string relationName)
		{
			foreach (BaseDataTableSource source in DataTable.Sources)
			{
				C1DataRow row;
				row = source.OnGetParentRow(this, relationName);
				if (row != null)
				{
					return row;
				}
			}
			return null;
		}

		#endregion

		#region Internal

		// This member is used internally and should not be used by external applications.
		/// <summary>
		/// Возвращает текущее значение поля записи с заданным индексом.
		/// </summary>
		/// <param name="fieldIndex">Индекс требуемого поля записи</param>
		/// <returns>
		/// Значение поля записи.
		/// </returns>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public object GetFieldValueNotNull(int fieldIndex)
		{
			// Reads the Current version. The meaning of the boolean flags is decided by
			// GetFieldValueAs.
			return m_dataItem.GetFieldValueAs(fieldIndex, false, DataRowVersionEnum.Current, true);
		}

		// This member is used internally and should not be used by external applications.
		/// <summary>
		/// Устанавливает значение поля записи с заданным индексом.
		/// </summary>
		/// <param name="fieldIndex">Индекс требуемого поля записи</param>
		/// <param name="value">Новое значение поля</param>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public void SetFieldValue(int fieldIndex, object value)
		{
			this[fieldIndex] = value;
		}

		// This member is used internally and should not be used by external applications.
		/// <summary>
		/// Возвращает <b>true</b>, если в поле записи с заданным индексом хранится значение <b>System.DBNull</b>.
		/// </summary>
		/// <param name="fieldIndex">Индекс требуемого поля записи</param>
		/// <returns>
		/// <b>true</b>, если в поле хранится значение <b>System.DBNull</b>; в противном случае — <b>false</b>.
		/// </returns>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public bool IsFieldValueNull(int fieldIndex)
		{
			return IsNull(fieldIndex);
		}

		// This member is used internally and should not be used by external applications.
		/// <summary>
		/// Устанавливает значение поля записи с заданным индексом в <b>null</b>.
		/// </summary>
		/// <param name="fieldIndex">Индекс требуемого поля записи</param>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public void SetFieldValueNull(int fieldIndex)
		{
			// Columns[fieldIndex] decides what happens when the index is out of range. The null
			// value is then written through SetNull.
			FieldDefinition field = m_dataItem.Rowset.Columns[fieldIndex];
			SetNull(field.Field);
		}

		/// <summary>
		/// Метод проверяет, совпадает ли имя полного набора записей с заданными параметрами.
		/// </summary>
		/// <param name="diagramName">Имя объекта <see cref="C1DataSet"/>.</param>
		/// <param name="entityName">Имя таблицы.</param>
		/// <returns>
		/// <b>true</b>, если имя полного набора записей совпадает с указанными параметрами; в противном случае — <b>false</b>.
		/// </returns>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public bool CheckFullRowsetName(string diagramName, string entityName)
		{
			string theDiagramName, theEntityName;
			m_dataItem.Rowset.GetTableNames(out theDiagramName, out theEntityName);
			// Both names must match exactly, using ordinal string equality.
			return diagramName == theDiagramName && entityName == theEntityName;
		}

		/// <summary>
		/// Возвращает элемент, представляющий эту запись в интерфейсе IList привязки данных .NET Framework. 
		/// </summary>
		[R("C1DataRow.DataItem", "Gets the object representing this row in data binding interface IList.")]
		public DataItem DataItem
		{
			get
			{
				return m_dataItem;
			}
		}

		/// <summary>
		/// Возвращает положение записи в <see cref="C1DataRowCollection"/>.
		/// </summary>
		[R("C1DataRow.Ordinal", "Gets the position of the row in the C1DataRowCollection.")]
		public int Ordinal
		{
			get
			{
				return m_dataItem.RowIndex;
			}
		}

		/// <summary>
		/// Возвращает или устанавливает пользовательские данные, связанные с записью.
		/// </summary>
		[R("C1DataRow.ExtendedData", "Gets a collection of custom user information associated with the row.")]
		public object ExtendedData
		{
			get
			{
				return m_extendedData;
			}
			set
			{
				m_extendedData = value;
			}
		}

		/// <summary>
		/// Возвращает объект <see cref="DataRow"/> из раздела Storage, соответствующий текущей записи.
		/// Если набор записей не основан на простой таблице, возвращается <b>null</b>.
		/// </summary>
		public System.Data.DataRow StorageDataRow
		{
			get
			{
				// Only rowsets whose entity is a SimpleTable have a storage row. For all others,
				// this gives null.
				if (!(m_dataItem.Rowset.Entity is Data.SchemaObjects.SimpleTable))
				{
					return null;
				}
				return m_dataItem.StorageRow;
			}
		}

		/// <summary>
		/// This sets the DataItem the row wraps. It must be set before any other member is used,
		/// because almost every member dereferences it.
		/// </summary>
		internal DataItem ItemHandle
		{
			get
			{
				return m_dataItem;
			}
			set
			{
				m_dataItem = value;
			}
		}
		#endregion
	}

	/// <summary>
	/// A row that owns a business logic object. Every change callback goes to that logic first and
	/// then to the table's attached sources through the base class.
	/// </summary>
	internal class LogicRow : C1DataRow
	{
		protected BaseLogic rowLogic;

		internal LogicRow(BaseLogic rowsetDef)
			: base()
		{
			rowLogic = rowsetDef;
		}

		/// <summary>
		/// The row logic runs before the attached sources for every change callback. Because val is
		/// passed by reference, a value the logic changes here is what the sources see and what
		/// finally gets stored.
		/// </summary>
		internal protected override void OnPreFieldChanged(int fieldNo, ref object val)
		{
			rowLogic.OnPreFieldChanged(this, fieldNo, ref val);
			base.OnPreFieldChanged(fieldNo, ref val);
		}

		internal protected override void OnPostFieldChanged(int fieldNo, object val, object oldVal)
		{
			rowLogic.OnPostFieldChanged(this, fieldNo, val, oldVal);
			base.OnPostFieldChanged(fieldNo, val, oldVal);
		}

		internal protected override void OnAfterChanges()
		{
			rowLogic.OnAfterChanges(this);
			base.OnAfterChanges();
		}

		internal protected override void OnPreBeginEdit()
		{
			rowLogic.OnPreBeginEdit(this);
			base.OnPreBeginEdit();
		}

		internal protected override void OnPostBeginEdit()
		{
			rowLogic.OnPostBeginEdit(this);
			base.OnPostBeginEdit();
		}

		internal protected override void OnPreEndEdit(bool modified)
		{
			rowLogic.OnPreEndEdit(this, modified);
			base.OnPreEndEdit(modified);
		}

		internal protected override void OnPostEndEdit(bool modified)
		{
			rowLogic.OnPostEndEdit(this, modified);
			base.OnPostEndEdit(modified);
		}

		internal protected override void OnPreCancelEdit()
		{
			rowLogic.OnPreCancelEdit(this);
			base.OnPreCancelEdit();
		}

		internal protected override void OnPostCancelEdit()
		{
			rowLogic.OnPostCancelEdit(this);
			base.OnPostCancelEdit();
		}

		internal protected override void OnPreEndAddNew()
		{
			rowLogic.OnPreEndAddNew(this);
			base.OnPreEndAddNew();
		}

		internal protected override void OnPostEndAddNew()
		{
			rowLogic.OnPostEndAddNew(this);
			base.OnPostEndAddNew();
		}

		internal protected override void OnPreFirstChange()
		{
			rowLogic.OnPreFirstChange(this);
			base.OnPreFirstChange();
		}

		internal protected override void OnPostFirstChange()
		{
			rowLogic.OnPostFirstChange(this);
			base.OnPostFirstChange();
		}

		internal protected override void OnPostAddNew(DataItem parentRow)
		{
			rowLogic.OnPostAddNew(this, parentRow == null ? null : parentRow.UserRow);
			base.OnPostAddNew(parentRow);
		}

		internal protected override void OnPreDelete()
		{
			rowLogic.OnPreDelete(this);
			base.OnPreDelete();
		}

		internal protected override void OnPostDelete(object[] values)
		{
			rowLogic.OnPostDelete(this, values);
			base.OnPostDelete(values);
		}
	}



	internal class TableRow : LogicRow
	{
		internal TableRow(C1TableLogic entityDef)
			: base(entityDef)
		{
		}
	}

	/// <summary>
	/// A row with data set logic that also takes part in finding child rows and parent rows.
	/// </summary>
	internal class DataSetRow : LogicRow
	{
		internal DataSetRow(C1DataSetLogic diagramDef)
			: base(diagramDef)
		{
		}

		/// <summary>
		/// Sources attached to the table see the list before the data set logic does. The logic
		/// runs last and can add to or replace what the sources put in the list.
		/// </summary>
		internal protected override void OnGetChildRows(ref ArrayList list, string relationName)
		{
			base.OnGetChildRows(ref list, relationName);
			((C1DataSetLogic)rowLogic).OnGetChildRows(this, relationName, ref list);
		}

		internal protected override C1DataRow OnGetParentRow(string relationName)
		{
			// Here the order is the reverse of the other callbacks: the data set logic is asked
			// first, and only if it returns null are the attached sources asked. A parent found by
			// the logic therefore hides any parent a source would supply.
			C1DataRow childRow = ((C1DataSetLogic)rowLogic).OnGetParentRow(this, relationName);
			if (childRow == null)
			{
				childRow = base.OnGetParentRow(relationName);
			}
			return childRow;
		}
	}
}
