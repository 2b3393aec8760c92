/*
 * Turns a diagram's schema into in-memory data tables, relations and per-view row generators, and
 * then fills them from database connections or from a shared cache. A loader is built over one
 * DiagramSession, which holds every table, relation, generator and mapping the loader registers,
 * so later steps look up what earlier steps added. Load must run before FetchData. Load creates
 * tables and relations first, then simple table views, then composite table views, and last the
 * view relations, and each step needs objects registered by the steps before it. FetchData groups
 * the views by connection, runs their fetchers inside optional transactions and, when a cache
 * manager exists, reads or stores cached results while holding that manager's lock.
 */
namespace App.Data
{
	using System;
	using System.Data;
	using App.Data.SchemaObjects;

	using System.Collections;
	using App.Data.InternalImpl;
	using System.Collections.Specialized;

	using System.Threading;

	internal class SchemaLoader
	{
		DiagramSession diagSession;
		/// <summary>
		/// Both lists are filled once by the constructor from the owner diagram. They are reused by
		/// LoadTablesAndRelations and by the primary-key check in FetchData.
		/// </summary>
		ArrayList tables = new ArrayList();
		ArrayList tableRelations = new ArrayList();
		internal SchemaLoader(DiagramSession session)
		{
			this.diagSession = session;
			// The lists are filled only here, so a table or relation added to the diagram after
			// construction is not seen by this loader.
			diagSession.OwnerDiagram.CollectTables(tables, tableRelations);
		}

		internal void Load()
		{
			// Tables and relations come first because the view passes below look up the data
			// tables, columns and data relations registered here.
			LoadTablesAndRelations(true);
			Diagram diagram = diagSession.OwnerDiagram;
			foreach(TableView node in diagram.TableViews)
			{
				ProcessSimpleTableView(node);
			}
			foreach(TableView node in diagram.TableViews)
			{
				ProcessCompositeTableView(node);
			}
			// Generators of both kinds must exist before this pass, which looks up the generator
			// of each end and, for composite ends, their builders.
			foreach(ViewRelation rel in diagram.ViewRelations)
			{
				ProcessViewRelation(rel);
			}
		}

		/// <summary>
		/// When createValidRelations is false, every newly created data relation gets a foreign key
		/// constraint whose update and delete rules are None, whatever the relation's own settings.
		/// </summary>
		internal void LoadTablesAndRelations(bool createValidRelations)
		{
			foreach(Table table in tables)
			{
				ProcessTable(table);
			}

			//1st, process non overridable relations
			//2nd, process overridable ones
			for(int j=0;j<2;j++)
			{
				foreach(Relation item in tableRelations)
				{
					SimpleRelation rel = item as SimpleRelation;
					if(rel!=null)
					{
						// Pass 0 keeps only non-overridable relations and pass 1 only overridable
						// ones. An overridable relation that matches an existing data relation
						// therefore copies rules set by a non-overridable one. Relations that are
						// not SimpleRelation are skipped in both passes.
						if(((j==0) && (rel.Overridable)) || (((j==1) && (!rel.Overridable))))
							continue;
						ProcessSimpleRelation(rel,createValidRelations);
					}
				}
			}
		}

		/// <summary>
		/// A null viewlist means all diagram views. A non-null virtualFetchInfo limits the fetch to
		/// the one view whose name matches it, and skips the diagram executing and executed events
		/// and the filter check. A connectionCollection entry replaces a table's connection when
		/// the two share a name.
		/// </summary>
		internal void FetchData(FilterConditions conds,VirtualFetchInfo virtualFetchInfo,IList viewlist,ConnectionCollection connectionCollection,bool useTransaction)
		{
			Diagram diag = diagSession.OwnerDiagram;
			if(viewlist == null) viewlist = diag.TableViews;
			ListDictionary memoryResident = null;
			ArrayList tableViewNames = null;
			// The cache manager object itself serves as the lock. It is held across the whole
			// cached fetch, so other fetches that lock it wait until this one has saved its
			// results.
			bool bUseCachedData = diagSession.CachedDataManager != null;
			if(bUseCachedData)
				Monitor.Enter(diagSession.CachedDataManager);
			try
			{

				if(bUseCachedData)
				{
					if(diagSession.CachedDataManager.IsCached(diagSession.DataSet))
					{
						// State is loaded and locked under the hash of the diagram name; the
						// matching UnlockState runs in the outer finally.
						diagSession.CachedDataManager.LoadStateAndLock(diag.Name.GetHashCode());
						// Every table in the diagram, not only the fetched ones, must have at
						// least one primary key field before cached data is used.
						foreach(Table t in tables)
						{
							bool hasKey = false;
							foreach(Field field in t.Fields)
							{
								if(field.PrimaryKey)
								{
									hasKey = true;
									break;
								}
							}
							if(!hasKey)
								throw new SchemaException(ErrorMessages.NeedPrimaryKeyField,t.Name,t.GetType());
						}
						memoryResident = new System.Collections.Specialized.ListDictionary();
						// One stamp is shared by all GetData calls of this fetch.
						int stamp = diagSession.CachedDataManager.GetUniqueStamp();
						foreach(TableView tableView in viewlist)
						{
							if(tableView.DataAccessMode != DataAccessModeEnum.Normal)
								throw new SchemaException(ErrorMessages.OnlyNormalTableView,tableView.Name,tableView.GetType());
							// Memory-resident views are never served from the cache. Views with a
							// cache hit go into memoryResident and are skipped by both fetch
							// passes below; their data is applied after the lock is released.
							if(IsMemoryResident(tableView))
								continue;
							CachedDataSet cachedData = diagSession.CachedDataManager.GetData(diag.Name,conds,tableView.Name,stamp);
							if(cachedData != null)
								memoryResident.Add(tableView,cachedData);
						}
					}
					else
					{
						// Without a cached data set the lock is released at once and
						// bUseCachedData becomes false. The finally below then neither unlocks
						// state nor exits the monitor a second time.
						bUseCachedData = false;
						Monitor.Exit(diagSession.CachedDataManager);
					}
				}
				// Maps each rowset generator to the fetcher that fills it. Both passes add to it,
				// and the execution block hooks up the entries in insertion order.
				ListDictionary virtuals = new System.Collections.Specialized.ListDictionary();

				{
					// Holds the distinct connections, after name substitution, used by any fetched
					// table; each is opened once below.
					ArrayList dbConnectionsList = new ArrayList();
					foreach(TableView tableView in viewlist)
					{
						if(virtualFetchInfo != null)
							if(virtualFetchInfo.TableViewName != tableView.Name)
								continue;

						// This first pass handles views over simple tables; views over composite
						// tables are handled in the second pass.
						SimpleTable table = tableView.Table as SimpleTable;
						if(table != null)
						{
							if(memoryResident != null)
								if(memoryResident.Contains(tableView))
									continue;
							SimpleTableView gen = diagSession.GetDataGenerator(tableView) as SimpleTableView;
							// A memory-resident view that already has items is not refetched, but
							// it and its required child rowsets must already be read-only.
							if(IsMemoryResident(tableView))
							{
								this.CheckTreeSortedOnlyAfterGenerated(gen);
								if(gen.Items.Count > 0)
									continue;
							}
							Connection dbConnection = null;
							if(table is DbTable)
								dbConnection = ((DbTable) table).Connection;
							if(dbConnection != null)
							{
								if(connectionCollection != null)
								{
									// A connection in connectionCollection with the same name
									// replaces the table's own connection for this fetch only.
									Connection newConnection = connectionCollection[dbConnection.Name];
									if(newConnection != null) dbConnection = newConnection;
								}
								if(!dbConnectionsList.Contains(dbConnection))
									dbConnectionsList.Add(dbConnection);
							}
							TableViewCommand generator = new TableViewCommand(diagSession,tableView,gen,dbConnection,gen.ViewLink);
							virtuals.Add(gen,generator);
							// View names are collected whenever a cache manager exists, but they
							// are stored only when the cached path is still active.
							if(diagSession.CachedDataManager != null)
							{
								if(tableViewNames == null)
									tableViewNames = new ArrayList();
								tableViewNames.Add(tableView.Name);
							}
						}
					}

					{
						// Collects the root entity names of composite views whose root is a fake
						// entity, stored with the cached data.
						StringCollection reused = null;
						foreach(TableView tableView in viewlist)
						{
							if(virtualFetchInfo != null)
								if(virtualFetchInfo.TableViewName != tableView.Name)
									continue;
							CompositeTable cTable = tableView.Table as CompositeTable;
							if(cTable != null)
							{
								if(memoryResident != null)
									if(memoryResident.Contains(tableView))
										continue;
								CompositeTableView compositeView = diagSession.GetDataGenerator(tableView) as CompositeTableView;
								if(IsMemoryResident(tableView))
								{
									this.CheckTreeSortedOnlyAfterGenerated(compositeView);
									if(compositeView.Items.Count > 0)
										continue;
								}
								CompositeTableBuilder cGen = new CompositeTableBuilder(diagSession,tableView,compositeView);

								// The builder filled by ProcessCompositeTableView lists the
								// composite's rows in the order they were attached, root first.
								CompositeBuilder reg = diagSession.GetTableViewProvider(tableView);

								Connection oldConnection = null;
								CompositeConnectionBuilder subGen = null;
								// generatorCount is the index of the connection group the current
								// row belongs to; count is the next free group index.
								int generatorCount = 0;
								int count = 0;
								for(int i=0;i<reg.m_totalCount;i++)
								{
									CompositeRow gCtv = reg.GetConnectionTableView(i);
									Connection dbConnection = null;
									if(gCtv.m_tableView.Table is DbTable)
										dbConnection = ((DbTable) gCtv.m_tableView.Table).Connection;
									if(dbConnection != null)
									{
										if(connectionCollection != null)
										{
											Connection newConnection = connectionCollection[dbConnection.Name];
											if(newConnection != null) dbConnection = newConnection;
										}
										if(!dbConnectionsList.Contains(dbConnection))
											dbConnectionsList.Add(dbConnection);
									}
									// A new group starts for the first row, for any row without a
									// connection, and whenever the connection differs from the
									// previous row's. For example, rows A and B on connection X
									// followed by C on Y give groups 0, 0 and 1, and C's group
									// requires AllowMultipleConnections.
									if((subGen == null) || (dbConnection == null) || (dbConnection != oldConnection))
									{
										generatorCount = count++;

										if((generatorCount>0) && (!cTable.AllowMultipleConnections))
											throw new SchemaException(ErrorMessages.NeedMultipleConnections,cTable.Name,typeof(CompositeTable));
										// A segment row limit is allowed only when the whole
										// composite forms one group that has a connection.
										if((generatorCount>0) || (dbConnection == null))
											if(tableView.SegmentRowLimit != 0)
												throw new SchemaException(ErrorMessages.NeedFirstConnection,cTable.Name,typeof(CompositeTable));

										subGen = new CompositeConnectionBuilder(cGen,generatorCount,dbConnection);
										cGen.AddSubConnection(subGen);
										gCtv.m_connection = generatorCount;
										oldConnection = dbConnection;
									}
									else
									{
										gCtv.m_connection = generatorCount;
										// A row that joins the current group must have its parent
										// in that same group, else RelationshipAcrossConnection is
										// thrown.
										if(gCtv.m_parent.m_connection != generatorCount)
											throw new SchemaException(ErrorMessages.RelationshipAcrossConnection,gCtv.m_tableView.Name,typeof(TableView));
									}
									// The AddTableView overload is chosen by the type of the row's
									// relation node.
									if (gCtv.m_tableViewGenerator is ParentRelationNode)
										subGen.AddTableView(gCtv.m_tableView,gCtv.m_rel,gCtv.m_parent == null ? null : gCtv.m_parent.m_tableView,(ParentRelationNode) gCtv.m_tableViewGenerator);
									else
										subGen.AddTableView(gCtv.m_tableView,gCtv.m_rel,gCtv.m_parent == null ? null : gCtv.m_parent.m_tableView,(TimestampRelationNode) gCtv.m_tableViewGenerator);
								}
								virtuals.Add(compositeView,cGen);
								if(diagSession.CachedDataManager != null)
								{
									ParentRelationNode ep = compositeView.CompositeTable.RootRelation;
									if(ep != null)
									{
										if(ep.IsFakeEntity)
										{
											if(reused == null)
												reused = new StringCollection();
											reused.Add(ep.EntityName);
										}
									}
									if(tableViewNames == null)
										tableViewNames = new ArrayList();
									tableViewNames.Add(tableView.Name);
								}
							}
						}

						{
							// dr is passed by reference to the executing handler and handed
							// unchanged to the executed handler in the finally below.
							IDataReader dr = null;
							// Single-view fetches raise neither diagram event.
							if(virtualFetchInfo == null)
								diagSession.QueryHandler.HandleDiagramExecuting(diagSession,diagSession.OwnerDiagram.Name,null,conds,DataSetEventStatusEnum.Continue,null,"",ref dr);
							{
								try
								{
									Exception ex = null;
									// Only connections that opened successfully are recorded, so
									// the finally closes exactly those.
									ArrayList open = new ArrayList();
									try
									{
										foreach(Connection conn in dbConnectionsList)
										{
											conn.Open();
											// A connection already holding a transaction is not
											// given a second one. The rollback and commit loops
											// below, however, act on every connection that holds
											// one, including these.
											if((useTransaction) && (conn.IsHoldTransaction==false))
												conn.BeginTransaction();
											open.Add(conn);
										}

										try
										{
											foreach(DictionaryEntry item in virtuals)
											{
												Hookup((Rowset) item.Key,(DataFetcher) item.Value,conds,virtualFetchInfo);
											}
										}
										catch (Exception exception)
										{
											// Rollback failures are ignored so that the hook-up
											// error is the one rethrown. Setting ex marks that an
											// error is already propagating.
											foreach(Connection conn in dbConnectionsList)
											{
												if(conn.IsHoldTransaction)
												{
													try
													{
														conn.RollbackTransaction();
													}
													catch{}
												}
											}
											ex = exception;
											throw exception;
										}
										try
										{
											// Commit runs only after every fetcher has hooked up
											// without error.
											foreach(Connection conn in dbConnectionsList)
											{
												if(conn.IsHoldTransaction)
													conn.CommitTransaction();
											}
										}
										catch(Exception exception)
										{
											ex = exception;
											throw exception;
										}
									}
									finally
									{
										// Every opened connection is closed even if one close
										// fails. The first close error is thrown only when no
										// fetch or commit error is already propagating.
										Exception closeError = null;
										for(int ix=0;ix<open.Count;ix++)
										{
											try
											{
												((Connection) open[ix]).Close();
											}
											catch(Exception exception)
											{ 
												if (closeError == null) 
													closeError = exception;
											}
										}
										if ((ex == null) && (closeError != null))
												throw closeError;
									}
								}
								finally
								{
									// Raised even when the fetch fails, paired with the executing
									// event above.
									if(virtualFetchInfo == null)
										diagSession.QueryHandler.HandleDiagramExecuted(diagSession,diagSession.OwnerDiagram.Name,null,conds,DataSetEventStatusEnum.Continue,null,"",dr);
								}
								if(virtualFetchInfo == null)
								{
									// After a full fetch, a condition whose criteria are missing
									// or not applied directly is rejected if it targets a
									// composite view, or a database table that has a table name
									// but no select command. Custom conditions, memory-resident
									// views and cache hits are exempt.
									foreach(FilterCondition item in conds)
									{
										if((!item.IsCustom) && (item.TableView != null) && (!IsMemoryResident(item.TableView)))
										{
											if((!item.HasCriteria) || (!item.CriteriaApplyDirectly))
											{
												if((memoryResident != null) && (memoryResident.Contains(item.TableView)))
													continue;

												DbTable st = item.TableView.Table as DbTable;
												if ((item.TableView.Table is CompositeTable) ||
													((st != null) && (st.Connection !=null) 
													&& (st.DbTableName.Length !=0 ) 
													&& (st.SelectCommandText.Length == 0))
													)
													throw new ArgumentException
                                                      (ErrorMessages.NonSelectableCommand);
											}
										}
									}
								}
								// The exposed and internal data sets are stored together under the
								// diagram name, the conditions and the names of the views fetched
								// in this call. The cache state is then saved while still locked.
								if(bUseCachedData)
								{
									if(tableViewNames != null)
									{
										CachedDataSet cachedData = new CachedDataSet(new SerializableDataSet(diagSession.ExposedDataSet,diagSession.InternalDataSet),new CachedDataSetInfo(reused));
										diagSession.CachedDataManager.Add(diag.Name,conds,(string[]) tableViewNames.ToArray(typeof(string)),cachedData);
										diagSession.CachedDataManager.SaveState();
									}
								}
							}
						}
					}
				}
			}
			finally
			{
				// Runs only when the cached path stayed active, releasing the state lock and the
				// monitor taken at the start.
				if(bUseCachedData)
				{
					diagSession.CachedDataManager.UnlockState();
					Monitor.Exit(diagSession.CachedDataManager);
				}
			}

			// Cache hits and pending changes recorded for this data set are applied outside the
			// lock. The applier is created only when there is something to apply.
			if(bUseCachedData)
			{
				DataSetChanges dc = diagSession.CachedDataChangesManager.GetChanges(diagSession.DataSet);
				DataSetChangesApplier exceptDC = null;
				if((memoryResident != null) || (dc != null))
					exceptDC = new DataSetChangesApplier(diagSession);
				if(memoryResident != null)
					exceptDC.ApplyMemoryResident(memoryResident,dc);
				if(dc != null)
					exceptDC.ApplyChanges(dc);
			}
		}

		/// <summary>
		/// Creates the in-memory data table for a simple table and registers it and each of its
		/// columns with the session. Primary key fields become key columns, and the table is bound
		/// to the exposed data set. Tables of other kinds are ignored, and a table without primary
		/// key fields gets no key columns.
		/// </summary>
		private void ProcessTable(Table table)
		{
			SimpleTable rt = table as SimpleTable;
			if(rt == null) return;
			SimpleTable2 vdt = new SimpleTable2(rt.Name,rt);
			diagSession.AddDataTable(rt,vdt);

			SchemaContext gen = new SchemaContext(diagSession,null,rt,vdt,null);
			SchemaBuilder builder = new SchemaBuilder(gen,null,null,null,0,0);
			builder.AddTableField(rt);
			ArrayList primaryKeys = new ArrayList();
			// The builder's first map holds one unit per table field. Each unit becomes a column,
			// and the session records which column belongs to which field so that relations and
			// views can find it later.
			foreach(TableColumn pUnit in ((ColumnList) builder.m_maps[0]).m_units)
			{
				ColumnField column = (ColumnField) vdt.AddField(pUnit.m_tableField);
				diagSession.AddTableColumn((SimpleTable) pUnit.m_tableField.Table,pUnit.m_tableField,column);
				if(pUnit.m_tableField.PrimaryKey)
					primaryKeys.Add(column);
			}
			if(primaryKeys.Count != 0)
				vdt.SetKeyColumns((ColumnField[]) primaryKeys.ToArray(typeof(ColumnField)));
			vdt.Bind(diagSession.RowsetSession,diagSession.ExposedDataSet);
		}

		/// <summary>
		/// Builds an order-independent signature of a column set by sorting the Table.Column names
		/// and joining them with no separator. For example, columns Orders.Id and Orders.CustId
		/// give "Orders.CustIdOrders.Id" in either order.
		/// </summary>
		private string GetColumnsString(System.Data.DataColumn[] columns)
		{
			ArrayList columnNames = new ArrayList();
			for(int i=0;i<columns.Length;i++)
			{
				System.Data.DataColumn c = columns[i];
				columnNames.Add(c.Table.TableName+"."+c.ColumnName);
			}
			columnNames.Sort();
			string names = "";
			for(int i=0;i<columnNames.Count;i++)
				names += columnNames[i];
			return names;
		}

		/// <summary>
		/// Creates or reuses a data relation in the exposed data set for one simple relation. It
		/// then records the relation with the session and links the two data tables with a hook
		/// column. Both ends must be simple tables whose data tables ProcessTable has already
		/// created.
		/// </summary>
		private void ProcessSimpleRelation(SimpleRelation rel,bool createValidRelations)
		{
			if((!(rel.Parent is SimpleTable)) || (!(rel.Child is SimpleTable)))
				throw new SchemaException(ErrorMessages.RelationForNonSimpleTable + rel.Name,rel.Name,typeof(SimpleRelation));

			SimpleTable2 parent = diagSession.GetDataTable((SimpleTable) rel.Parent) as SimpleTable2;
			SimpleTable2 child = diagSession.GetDataTable((SimpleTable) rel.Child) as SimpleTable2;
		
			// A relation with no join conditions is skipped only for an express schema and is an
			// error otherwise.
			if(rel.Joins.Count == 0)
			{
				if(rel.Schema.IsExpress)
					return;
				throw new SchemaException(ErrorMessages.RelationNeedsJoin + rel.Name,rel.Name,typeof(SimpleRelation));
			}

			System.Data.DataColumn[] parentColumns = new System.Data.DataColumn[(uint) rel.Joins.Count];
			System.Data.DataColumn[] childColumns = new System.Data.DataColumn[(uint) rel.Joins.Count];

			for(int i=0;i<rel.Joins.Count;i++)
			{
				JoinCondition join = rel.Joins[i];
				// Each join's fields are resolved first to the columns ProcessTable registered,
				// and then to the storage columns by column name.
				ColumnField parentColumn = diagSession.GetTableColumn((SimpleTable) join.ParentField.Table,join.ParentField) as ColumnField;
				ColumnField childColumn = diagSession.GetTableColumn((SimpleTable) join.ChildField.Table,join.ChildField) as ColumnField;
				parentColumns[i] = parent.Storage.Columns[parentColumn.ColumnName];
				childColumns[i] = child.Storage.Columns[childColumn.ColumnName];
			}

			// For many-to-one relations the arrays are swapped so that the data relation's parent
			// side is always the "one" side.
			if(rel.Cardinality == RelationCardinalityEnum.ManyToOne)
			{
				System.Data.DataColumn[] tmp = childColumns;
				childColumns = parentColumns;
				parentColumns = tmp;
			}

			SchemaDataRelation relation = null;
			bool swap = false;
			string parentColumnsString = GetColumnsString(parentColumns);
			string childColumnsString = GetColumnsString(childColumns);
			// An existing relation with the same column signatures is reused. One whose signatures
			// are swapped would form a cycle and is rejected below.
			foreach(SchemaDataRelation r in diagSession.ExposedDataSet.Relations)
			{
				string rParentColumnsString = GetColumnsString(r.ParentColumns);
				string rChildColumnsString = GetColumnsString(r.ChildColumns);
				
				if((parentColumnsString == rParentColumnsString) && (childColumnsString == rChildColumnsString))
				{
					relation = r;
					break;
				}
				if((parentColumnsString == rChildColumnsString) && (childColumnsString == rParentColumnsString)) //swapped
				{
					swap = true;
					relation = r;
					break;
				}
			}
			if(relation != null)
			{
				SimpleRelation srel = relation.SchemaRelation;
				if (swap)
				{
					throw new SchemaException(ErrorMessages.CyclicRelationship + rel.Name + ", " + srel.Name, "", typeof(SimpleRelation));
				}
				// An overridable relation takes over the existing relation's rules; a
				// non-overridable one must match them exactly.
				if(rel.Overridable)
				{
					rel.EnforceConstraints = srel.EnforceConstraints;
					rel.DeleteCascadeRule = srel.DeleteCascadeRule;
					rel.UpdateCascadeRule = srel.UpdateCascadeRule;
					rel.UpdateCascadeServer = srel.UpdateCascadeServer;
				}
				else
				{
					if(rel.EnforceConstraints != srel.EnforceConstraints)
						throw new SchemaException(ErrorMessages.DuplicateEnforceConstraints + rel.Name + ", " + srel.Name,"",typeof(SimpleRelation));
					if(rel.DeleteCascadeRule != srel.DeleteCascadeRule)
						throw new SchemaException(ErrorMessages.DuplicateDeleteCascadeRule + rel.Name + ", " + srel.Name,"",typeof(SimpleRelation));
					if(rel.UpdateCascadeRule != srel.UpdateCascadeRule)
						throw new SchemaException(ErrorMessages.DuplicateUpdateCascadeRule + rel.Name + ", " + srel.Name,"",typeof(SimpleRelation));
					if(rel.UpdateCascadeServer != srel.UpdateCascadeServer)
						throw new SchemaException(ErrorMessages.DuplicateUpdateCascadeServer + rel.Name + ", " + srel.Name,"",typeof(SimpleRelation));
				}
			}
			else
			{
				swap = false;
				// Without valid relations a constraint is always requested, and both of its rules
				// are set to None below.
				bool enforceConstraint =  rel.EnforceConstraints || (!createValidRelations);
				relation = new SchemaDataRelation(rel,rel.Name,parentColumns,childColumns,enforceConstraint);
				diagSession.ExposedDataSet.Relations.Add(relation);
				if(enforceConstraint)
				{
					ForeignKeyConstraint fConstraint = relation.ChildKeyConstraint;
					if(!createValidRelations)
					{
						fConstraint.UpdateRule = System.Data.Rule.None;
						fConstraint.DeleteRule = System.Data.Rule.None;
					}
					else
					{
						// Enum values not listed here leave the constraint's rule unchanged.
						switch(rel.UpdateCascadeRule)
						{
							case ReferentialIntegrityRuleEnum.Cascade:
								fConstraint.UpdateRule = System.Data.Rule.Cascade;
								break;
							case ReferentialIntegrityRuleEnum.None:
								fConstraint.UpdateRule = System.Data.Rule.None;
								break;
							case ReferentialIntegrityRuleEnum.SetDefault:
								fConstraint.UpdateRule = System.Data.Rule.SetDefault;
								break;
							case ReferentialIntegrityRuleEnum.SetNull:
								fConstraint.UpdateRule = System.Data.Rule.SetNull;
								break;
						}

						switch(rel.DeleteCascadeRule)
						{
							case ReferentialIntegrityRuleEnum.Cascade:
								fConstraint.DeleteRule = System.Data.Rule.Cascade;
								break;
							case ReferentialIntegrityRuleEnum.None:
								fConstraint.DeleteRule = System.Data.Rule.None;
								break;
							case ReferentialIntegrityRuleEnum.SetDefault:
								fConstraint.DeleteRule = System.Data.Rule.SetDefault;
								break;
							case ReferentialIntegrityRuleEnum.SetNull:
								fConstraint.DeleteRule = System.Data.Rule.SetNull;
								break;
						}
					}
				}
			}

			// reverse tells the session and the link that the data relation's parent columns
			// belong to the relation's child table.
			bool reverse = (rel.Cardinality == RelationCardinalityEnum.ManyToOne);
			if(swap) reverse = !reverse;
			diagSession.AddRelation(rel,relation,reverse);

			RelationLink rev = new RelationLink(parent,child,rel.Name,relation,reverse);
			parent.RegisterRelation(rev);
			child.RegisterRelation(rev);
			rev.AddHookColumn();
		}

		/// <summary>
		/// Creates and registers the row generator for a view over a simple table. Each view field
		/// maps either to the data table column of its table field or, when it has no table field,
		/// to a view-only field. The generator is then bound to the internal data set.
		/// </summary>
		private void ProcessSimpleTableView(TableView node)
		{
			SimpleTable rt = node.Table as SimpleTable;
			if(rt == null) return;
			SimpleTable2 vdt = diagSession.GetDataTable(rt) as SimpleTable2;
			SimpleTableView gen = new SimpleTableView(vdt,node.Name,node);

			diagSession.AddDataGenerator(node,gen);

			foreach(TableViewField tvField in node.Fields)
			{
				FieldDefinition field;
				if(tvField.TableField != null)
				{
					ColumnField column = diagSession.GetTableColumn(rt,tvField.TableField) as ColumnField;
					field = gen.AddRelatedField(tvField,column);
				}
				else
				{
					field = gen.AddViewField(tvField);
				}
				diagSession.AddMapping(node,tvField,field);

			}
			gen.Bind(diagSession.RowsetSession,diagSession.InternalDataSet);
		}

		/// <summary>
		/// Links the generators at the two ends of a view relation. A GetRowsEvent relation gets
		/// only a hook with no data relation and row indexes of -1. Otherwise the data relation
		/// comes from the session, and the row indexes choose which part of each end takes part.
		/// When either end is composite, a second mapping also links the underlying tables.
		/// </summary>
		private void ProcessViewRelation(ViewRelation rel)
		{
			TableView parent = rel.Parent;
			TableView child = rel.Child;

			Rowset vdParent = diagSession.GetDataGenerator(parent);
			Rowset vdChild = diagSession.GetDataGenerator(child);

			if(rel.GetRowsEvent)
			{
				RelationMapping vtmHook = new RelationMapping(vdParent,vdChild,rel.Name,null,-1,-1,false,true,rel.OneWay);
				vdParent.RegisterRelation(vtmHook);
				vdChild.RegisterRelation(vtmHook);
				vtmHook.AddHookColumn();
				return;
			}


			Relation crel = rel.Relation;
			if(crel == null)
				throw new SchemaException(ErrorMessages.ViewRelationWithoutRelation + rel.Name,rel.Name,typeof(ViewRelation));
			if((rel.Parent == null) || (rel.Child == null))
				throw new SchemaException(ErrorMessages.RelationForNonSimpleTable + rel.Name,rel.Name,typeof(ViewRelation));

			SimpleRelation rlt = crel as SimpleRelation;
			CompositeRelation cptRel = crel as CompositeRelation;
			// A composite relation is resolved through its underlying simple relation, whose data
			// relation was registered by ProcessSimpleRelation.
			Relation relation = cptRel!=null?cptRel.SimpleRelation:crel;
			bool parentReversed;
			System.Data.DataRelation nrel = diagSession.GetDataRelations(relation,out parentReversed);


			Table tParent = parent.Table;
			Table tChild = child.Table;

			// When the relation's parent table is the child view's table, the reversal flag flips.
			// For example, a stored flag of false becomes true in that case.
			bool mapReversed = relation.Parent == tChild;
			if(mapReversed)
				parentReversed = !parentReversed;

			int parentRowIndex = -1;
			int childRowIndex = -1;

			if(rlt!=null)
			{
				if(!(vdParent is SimpleTableView) || !(vdChild is SimpleTableView))
					throw new SchemaException(ErrorMessages.RelationForNonSimpleTable + rel.Name,rel.Name,typeof(ViewRelation));

				// For a simple relation both ends must be simple views, and each index is that
				// view's own link index.
				parentRowIndex = ((SimpleTableView) vdParent).ViewLink.Index;
				childRowIndex = ((SimpleTableView) vdChild).ViewLink.Index;
			}
			else if(cptRel!=null)
			{
				// For a composite relation each end uses the index of the composite row for the
				// matching inner view. When that inner view is null, the end uses its own link
				// index instead.
				TableView pParent = mapReversed?cptRel.ChildTableView:cptRel.ParentTableView;
				TableView pChild = mapReversed?cptRel.ParentTableView:cptRel.ChildTableView;
				CompositeRow parentCTV = null;
				CompositeRow childCTV = null;
				if(pParent != null)
				{
					CompositeBuilder reg1 = diagSession.GetTableViewProvider(parent);
					parentCTV = reg1.FindConnectionTableView(pParent);
					parentRowIndex = parentCTV.m_tableViewGenerator.Index;
				}
				else
				{
					parentRowIndex = ((SimpleTableView) vdParent).ViewLink.Index;
				}
				if(pChild != null)
				{
					CompositeBuilder reg2 = diagSession.GetTableViewProvider(child);
					childCTV = reg2.FindConnectionTableView(pChild);
					childRowIndex = childCTV.m_tableViewGenerator.Index;
				}
				else
				{
					childRowIndex = ((SimpleTableView) vdChild).ViewLink.Index;
				}
			}

			RelationMapping vtmHookRel = new RelationMapping(vdParent,vdChild,rel.Name,nrel,parentRowIndex,childRowIndex,parentReversed,false,false);
			vdParent.RegisterRelation(vtmHookRel);
			vdChild.RegisterRelation(vtmHookRel);
			vtmHookRel.AddHookColumn();

			if((cptRel != null) && (!rel.GetRowsEvent))
			{
				CompositeTableView vParentBindGenerator = vdParent as CompositeTableView;
				CompositeTableView vChildBindGenerator = vdChild as CompositeTableView;
				// The table-level mapping uses the composite table for a composite end and the
				// registered data table otherwise, with an index of -1 on the non-composite side.
				Rowset vdt1 = vParentBindGenerator != null?vParentBindGenerator.CompositeTable:diagSession.GetDataTable(tParent);
				Rowset vdt2 = vChildBindGenerator != null?vChildBindGenerator.CompositeTable:diagSession.GetDataTable(tChild);
				if((vParentBindGenerator != null) || (vChildBindGenerator != null))
				{
					RelationMapping vtmHook1 = new RelationMapping(vdt1,vdt2,cptRel.Name,nrel,vParentBindGenerator != null?parentRowIndex:-1,vChildBindGenerator != null?childRowIndex:-1,parentReversed,false,false);
					vdt1.RegisterRelation(vtmHook1);
					vdt2.RegisterRelation(vtmHook1);
					vtmHook1.AddHookColumn();
				}
			}
		}

		/// <summary>
		/// Builds the generator for a view over a composite table. It arranges the composite
		/// definition's inner views into a tree of rows in a CompositeBuilder and creates a
		/// relation node for each row, then adds the composite fields and the view fields. The
		/// definition must be non-empty, the first view's chain of first parents must not loop, and
		/// no inner view may have more than one parent.
		/// </summary>
		private void ProcessCompositeTableView(TableView node)
		{
			CompositeTable ct = node.Table as CompositeTable;
			if(ct == null) return;
			CompositeTableView vdt = new CompositeTableView(node.Name,node);
			diagSession.AddDataGenerator(node,vdt);

			CompositeBuilder ctm = new CompositeBuilder(node);
			diagSession.AddCompositeTableMap(node,ctm);

			Diagram cDiag = ct.CompositeTableDef;
			if(cDiag.TableViews.Count == 0)
				throw new SchemaException(ErrorMessages.CompositeDefinitionMissing + ct.Name,ct.Name,typeof(CompositeTable));
			// The root is found by climbing first parents from the first view. Returning to the
			// first view stops the climb, and a root that still has parents means the chain is
			// circular.
			TableView start = cDiag.TableViews[0];
			while(start.Parents.Count != 0)
			{
				start = start.Parents[0].Parent;
				if(start == cDiag.TableViews[0])
					break;
			}
			if(start.Parents.Count !=0 )
				throw new SchemaException(ErrorMessages.CompositeDefinitionWithCircle + ct.Name,ct.Name,typeof(CompositeTable));

			foreach(TableView view in cDiag.TableViews)
			{
				if(view.Parents.Count > 1 )
					throw new SchemaException(ErrorMessages.CompositeMultipleParents + ct.Name,ct.Name,typeof(CompositeTable));
			}

			int relIndex = 0;
			CompositeRow treg = ctm.AddConnectionTableView();
			treg.m_tableView = start;
			treg.m_parent = null;
			SimpleTable2 dtParent = diagSession.GetDataTable((SimpleTable) start.Table) as SimpleTable2;
			// Relation names are built from the prefix, a running index and the view name. The
			// root uses index 0, and each attached row uses the next index.
			string relName0 = ErrorMessages.CompositeRelationPrefix + relIndex.ToString(System.Globalization.CultureInfo.InvariantCulture) + node.Name;
			treg.m_tableViewGenerator = vdt.CompositeTable.CreateRootRelation(dtParent,null,start,null,relName0);
			treg.m_rel = null;

			// Pass 0 attaches many-to-one children, repeating until nothing more attaches; pass 1
			// then makes a single sweep for the other children. If pass 1 attached any row, done
			// stays true and both passes repeat, so the loop ends only when a full round adds
			// nothing.
			bool done = true;
			while(done)
			{
				for(int pc=0;pc<2;pc++)
				{
					done = true;
					while(done)
					{
						done = false;
						foreach(TableView view in cDiag.TableViews)
						{
							if(ctm.FindConnectionTableView(view) == null)
							{
								// Every view not yet placed must have exactly one parent through a
								// simple relation. A view whose parent is not placed yet waits for
								// a later sweep.
								if(view.Parents.Count != 1)
									throw new SchemaException(ErrorMessages.CompositeNeedOneParent + ct.Name,ct.Name,typeof(CompositeTable));
								ViewRelation relation = view.Parents[0];
								if((relation == null) || (relation.Relation == null) || (!(relation.Relation is SimpleRelation)))
									throw new SchemaException(ErrorMessages.NeedOneValidRelationship + view.Name, view.Name,typeof(TableView));
																	
								if((pc == 0) == (relation.Cardinality == RelationCardinalityEnum.ManyToOne))
								{
									TableView parent = relation.Parent;
									CompositeRow tp = ctm.FindConnectionTableView(parent);
									if(tp != null)
									{
										CompositeRow tpVector = ctm.AddConnectionTableView();
										tpVector.m_tableView = view;
										tpVector.m_parent = tp;
										tpVector.m_rel = relation;
										dtParent = diagSession.GetDataTable((SimpleTable) view.Table) as SimpleTable2;
										bool rev;
										System.Data.DataRelation relRel = diagSession.GetDataRelations(relation.Relation,out rev);
										string relName = ErrorMessages.CompositeRelationPrefix
											+ (++relIndex).ToString(System.Globalization.CultureInfo.InvariantCulture) 
											+ node.Name;
										// Many-to-one children get a dual relation node and other
										// children a root relation node, each chained to its
										// parent's node.
										if(pc == 0)
											tpVector.m_tableViewGenerator = vdt.CompositeTable.CreateDualRelation(dtParent,tp.m_tableViewGenerator,view,relRel,relName);
										else
											tpVector.m_tableViewGenerator = vdt.CompositeTable.CreateRootRelation(dtParent,tp.m_tableViewGenerator,view,relRel,relName);
										done = true;
									}
								}
							}
						}
						if(pc == 1)
							break;
					}
				}
			}

			// Any view still unplaced after the loop cannot be reached from the root.
			foreach(TableView view in cDiag.TableViews)
			{
				if(ctm.FindConnectionTableView(view) == null)
						throw new SchemaException(ErrorMessages.UnconnectableTableView + ct.Name,ct.Name,typeof(CompositeTable));
			}

			// Every field of the composite table must be a composite field. A field tied to a view
			// field becomes a column read through the relation node of that view's row; other
			// fields become plain fields.
			foreach(TableField tField in ct.Fields)
			{
				CompositeTableField cTableField = tField as CompositeTableField;
				if(cTableField == null)
					throw new SchemaException(ErrorMessages.NonCompositeTableField, ct.Name + "." + tField.Name, typeof(TableField));
				if(cTableField.TableViewField != null)
				{
					FieldDefinition tblColumn = diagSession.GetTableColumn((SimpleTable) cTableField.TableViewField.TableField.Table, cTableField.TableViewField.TableField);
					CompositeRow provider = ctm.FindConnectionTableView(cTableField.TableViewField.TableView);
					// When the field's view is not in the tree, the column is created with no
					// relation node.
					ChildRelation tmItem = provider == null?null:provider.m_tableViewGenerator;
					vdt.CompositeTable.CreateViewField(cTableField,tblColumn,tmItem);
				}
				else
				{
					vdt.CompositeTable.CreateField(cTableField);
				}
			}

			// A view field with a table field maps to the composite column whose schema field is
			// that field, or to null when none matches.
			foreach(TableViewField tvField in node.Fields)
			{
				FieldDefinition ti;
				if(tvField.TableField != null)
				{
					FieldDefinition column = null;
					foreach(FieldDefinition c in vdt.CompositeTable.Columns)
					{
						if(c.SchemaField == tvField.TableField)
						{
							column = c;
							break;
						}
					}
					ti = vdt.CreateColumnViewField(tvField,column);
				}
				else
					ti = vdt.CreateColumnField(tvField);

				diagSession.AddMapping(node,tvField,ti);
			}

			vdt.Bind(diagSession.RowsetSession,diagSession.InternalDataSet);
		}

		/// <summary>
		/// Lets the fetcher fill its rowset; the fetcher may replace the fetch info. For a full
		/// fetch of a rowset that has a diagram binding, the binding then caches the data using the
		/// sort from that info.
		/// </summary>
		private void Hookup(Rowset gen,DataFetcher gBase,FilterConditions conds,VirtualFetchInfo virtualFetchInfo)
		{
			VirtualFetchInfo vfi = virtualFetchInfo;
			bool doCachedData = (gen.DiagramBinding != null) && (virtualFetchInfo == null);
			gBase.Hookup(conds,ref vfi);
			if(doCachedData)
			{
				gen.DiagramBinding.CachedDataTable(conds,vfi,vfi.Sort);
			}
		}
		
		/// <summary>
		/// With no data set, no view is memory-resident.
		/// </summary>
		private bool IsMemoryResident(TableView tableView)
		{
			if(diagSession.DataSet == null)
				return false;
			return diagSession.DataSet.IsMemoryResident(tableView);
		}
		/// <summary>
		/// Requires the rowset, and every child rowset it reports as required, to be read-only.
		/// Otherwise it throws RelationBeforeGenerate naming the top rowset's entity.
		/// </summary>
		private void CheckTreeSortedOnlyAfterGenerated(Rowset tview)
		{
			if(!tview.ReadOnly)
				throw new SchemaException(ErrorMessages.RelationBeforeGenerate,tview.Entity.Name,tview.Entity.GetType());

			ArrayList all = new ArrayList();
			tview.CollectRequired(all,true);
			foreach(ChildRelation rel in all)
			{
				Rowset child = rel.ChildRowset;
				if(!child.ReadOnly)
					throw new SchemaException(ErrorMessages.RelationBeforeGenerate,tview.Entity.Name,tview.Entity.GetType());
			}
		}
	}
}
