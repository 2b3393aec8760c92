/*
 * Provides the design surface for a report: each section gets a layout entry in the section cache,
 * with a strip drawn above it and a band holding its fields. Fields are positioned in twips and
 * drawn in pixels. Mouse and keyboard input goes to separate handler objects, which call back into
 * the internal helpers below to hit-test, select, move, resize, create and delete fields. Host
 * events are raised before a change, so the host can cancel or take over drawing. Setting Report
 * resets selection, undo and layout. OnPaint recomputes the layout before drawing, because the
 * ruler sizes may have changed.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using C1.Win.C1Report;
using C1.Util.Localization;

namespace C1.Win.C1ReportDesigner
{
	/// <summary>
	/// Design surface for a <see cref="C1.Win.C1Report.C1Report"/>: rulers, a strip and a band
	/// for each section, the fields, and mouse and keyboard editing with undo.
	/// </summary>
	[Designer(typeof(ReportDesignerDesigner))]
	public class C1ReportDesigner : Util.ScrollableControl
	{
		#region fields

		/// <summary>
		/// The order of selection matters: the last entry is the primary field. It gets the sizing
		/// handles, is the target of in-place editing, and is where ShiftSelection starts from.
		/// </summary>
		internal ArrayListChecked		_selection;
		internal C1.Win.C1Report.C1Report _report;
		/// <summary>
		/// _cxRuler is the horizontal pixel offset where the report's bands begin. Grid snapping,
		/// the scroll width and the header text position are all measured from it.
		/// </summary>
		internal int					_cxRuler, _cyRuler;
		internal int					_pasteSection = -1;	// section type, -1 for none
		internal object					_createFieldInfo;	// not null: create-field mode
		/// <summary>
		/// Holds one entry per report section in layout order, with band (_rc) and strip
		/// (_rcHeader) rectangles in unscrolled pixels. Update rebuilds it inside UpdateDimensions.
		/// </summary>
		internal SectionInfoCollection	_sectionCache;
		internal MouseHandler			_mouseHandler;
		internal KeyboardHandler		_keyboardHandler;
		internal int					_cols = 1;
		internal Brush					_brSection, _brEdge;
		internal Grid					_grid;
		Ruler							_ruler;
		UndoStack						_undoStack;
		/// <summary>
		/// The screen resolution, read once in the constructor. Every twips/pixel conversion uses
		/// it.
		/// </summary>
		float							_dpiX, _dpiY;
		TextBox							_editor;			// in-place editor of a field's text
		Field							_editField;
		/// <summary>
		/// Shared by all instances and created by the first constructor to run: one line, no
		/// wrapping, vertically centred in the header strip.
		/// </summary>
		static StringFormat				_sfHeader;

		#endregion

		#region events

		[C1Description("SelectionChanged", "Fires when the selection or the paste section changes.")]
		public event EventHandler SelectionChanged;

		[C1Description("ValuesChanged", "Fires when the user changes the report: fields, sizes or text.")]
		public event EventHandler ValuesChanged;

		[C1Description("ResizeFieldSection", "Fires before a field, a section or the report width is resized.")]
		public event ResizeFieldSectionEventHandler ResizeFieldSection;

		[C1Description("CreateField", "Fires when the user has dragged the rectangle of a new field.")]
		public event CreateFieldEventHandler CreateField;

		[C1Description("DeleteField", "Fires before a selected field is deleted.")]
		public event DeleteFieldEventHandler DeleteField;

		[C1Description("MoveCopyFields", "Fires before the selected fields are dragged.")]
		public event MoveCopyFieldsEventHandler MoveCopyFields;

		[C1Description("RenderField", "Fires before a field is painted.")]
		public event RenderFieldEventHandler RenderField;

		[C1Description("RenderSectionHeader", "Fires before the strip above a section is painted.")]
		public event RenderSectionHeaderEventHandler RenderSectionHeader;

		#endregion

		#region ctor

		public C1ReportDesigner()
		{
			// Double-buffered user painting with a full redraw on resize. Selectable lets the
			// control take focus, so key events reach the keyboard handler.
			SetStyle(ControlStyles.UserPaint | ControlStyles.AllPaintingInWmPaint |
				ControlStyles.OptimizedDoubleBuffer | ControlStyles.ResizeRedraw | ControlStyles.Selectable, true);
			// A Graphics object for a null window handle uses the screen, so these values are the
			// screen's DPI.
			using (Graphics g = Graphics.FromHwnd(IntPtr.Zero))
			{
				_dpiX = g.DpiX;
				_dpiY = g.DpiY;
			}
			if (_sfHeader == null)
			{
				_sfHeader = new StringFormat(StringFormatFlags.NoWrap);
				_sfHeader.LineAlignment = StringAlignment.Center;
			}
			BackColor = SystemColors.AppWorkspace;
			_brSection = SystemBrushes.Control;
			_brEdge = SystemBrushes.ControlDark;
			_selection = new ArrayListChecked();
			_ruler = new Ruler(this);
			// This must come after the DPI is read: the Grid constructor calls ToPixelsX/ToPixelsY
			// to size one tick.
			_grid = new Grid(this);
			_sectionCache = new SectionInfoCollection(this);
			_mouseHandler = new MouseHandler(this);
			_keyboardHandler = new KeyboardHandler(this);
			_undoStack = new UndoStack(this);
		}

		#endregion

		#region public API

		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),
		C1Description("Report", "Gets or sets the report being designed.")]
		public C1.Win.C1Report.C1Report Report
		{
			get { return _report; }
			set
			{
				// An open edit is discarded rather than committed, because its field belongs to
				// the outgoing report. The undo history is cleared for the same reason.
				EndEditing(false);
				_report = value;
				_selection.Clear();
				_pasteSection = -1;
				_undoStack.Clear();
				UpdateDimensions();
				Invalidate();
				FireSelectionChanged();
			}
		}

		[C1Category("Appearance"), C1Description("Ruler", "Gets the rulers' appearance and visibility.")]
		public Ruler Ruler
		{
			get { return _ruler; }
		}

		[C1Category("Behavior"), C1Description("Grid", "Gets the grid that fields snap to.")]
		public Grid Grid
		{
			get { return _grid; }
		}

		[Browsable(false), C1Description("UndoStack", "Gets the undo history of the report.")]
		public UndoStack UndoStack
		{
			get { return _undoStack; }
		}

		/// <summary>The selected fields, in the order they were selected.</summary>
		[Browsable(false)]
		public Field[] SelectedFields
		{
			// Returns a copy of the selection, so a caller can iterate it while the selection
			// changes, as DeleteSelection does.
			get { return (Field[])_selection.ToArray(typeof(Field)); }
		}

		/// <summary>Set to an object describing a field to create: the next rectangle dragged
		/// on a section raises CreateField with it. Null (or Esc) ends create-field mode.</summary>
		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public object CreateFieldInfo
		{
			get { return _createFieldInfo; }
			set { _createFieldInfo = value; }
		}

		/// <summary>Tests a point in client coordinates.</summary>
		public HitTestInfo HitTest(int x, int y)
		{
			return new HitTestInfo(this, x, y);
		}

		#endregion

		#region helpers' API: layout and units

		/// <summary>
		/// Looks up a section by its position in the layout. The overload below searches by section
		/// type and returns null when the report has no section of that type.
		/// </summary>
		internal SectionInfo SI(int index)
		{
			return _sectionCache[index];
		}

		SectionInfo SI(SectionTypeEnum type)
		{
			foreach (SectionInfo si in _sectionCache)
				if (si._section.Type == type)
					return si;
			return null;
		}

		/// <summary>
		/// There are 1440 twips per inch. At 96 DPI, 720 twips gives 48 px. The round trip is
		/// lossy: 100 twips becomes 6.67, rounded to 7 px, which converts back to 105 twips.
		/// </summary>
		internal int ToPixelsX(double twips) { return (int)Math.Round(twips * _dpiX / 1440); }
		internal int ToPixelsY(double twips) { return (int)Math.Round(twips * _dpiY / 1440); }
		internal double ToTwipsX(int pixels) { return pixels * 1440.0 / _dpiX; }
		internal double ToTwipsY(int pixels) { return pixels * 1440.0 / _dpiY; }

		/// <summary>Lays the bands out again and sizes the scroll area to them.</summary>
		internal void UpdateDimensions()
		{
			// Clamped to at least 1 so that column multiplications never produce zero width.
			_cols = _report != null ? Math.Max(1, _report.Layout.Columns) : 1;
			_sectionCache.Update();
			Size sz = Size.Empty;
			if (_sectionCache.Count > 0)
			{
				const int margin = 20;
				SectionInfo last = SI(_sectionCache.Count - 1);
				// Width is ruler + columns × band width + 20, for example 30 + 2 × 600 + 20 = 1250
				// px. Height is the bottom of the last band + 20.
				sz = new Size(_cxRuler + _cols * SI(0)._rc.Width + margin, last._rc.Bottom + margin);
			}
			// One arrow-scroll step moves two grid ticks.
			SmallChange = new Size(2 * _grid._pixPerTick.X, 2 * _grid._pixPerTick.Y);
			ScrollSize = sz;
		}

		/// <summary>Grows the report width and the section heights to hold their fields.</summary>
		internal void ValidateReportDimensions()
		{
			if (_report == null)
				return;
			Layout layout = _report.Layout;
			foreach (Field fld in _report.Fields)
			{
				// sections other than the detail span all columns
				int cols = fld.Section == SectionTypeEnum.Detail ? 1 : _cols;
				// A detail field lies within one column, so its right edge is compared with Width.
				// Other sections span every column. With 3 columns and Width 3000, a header field
				// ending at 10000 exceeds 9000, so Width becomes 3333.3. Width and heights are
				// only ever increased here, never reduced.
				if (fld.Left + fld.Width > layout.Width * cols)
					layout.Width = (fld.Left + fld.Width) / cols;
			}
			foreach (Section sec in _report.Sections)
				foreach (Field fld in sec.Fields)
					if (fld.Top + fld.Height > sec.Height)
						sec.Height = fld.Top + fld.Height;
			UpdateDimensions();
		}

		/// <summary>A field's rectangle in pixels, in client coordinates when screen is true,
		/// else in unscrolled coordinates.</summary>
		internal Rectangle GetFieldRect(Field fld, bool screen)
		{
			SectionInfo si = SI(fld.Section);
			// A field whose section is not in the cache has no place on the surface and gets an
			// empty rectangle.
			if (si == null)
				return Rectangle.Empty;
			Rectangle rc = new Rectangle(si._rc.X + ToPixelsX(fld.Left), si._rc.Y + ToPixelsY(fld.Top),
				ToPixelsX(fld.Width), ToPixelsY(fld.Height));
			if (screen)
				rc.Offset(ScrollPosition);
			return rc;
		}

		internal void SetFieldRect(Field fld, Rectangle rc)
		{
			SetFieldRect(fld, rc, (SectionTypeEnum)(-1));
		}

		/// <summary>Places a field at a client rectangle, in the given section ((SectionTypeEnum)(-1)
		/// keeps its section). Only the values whose pixels changed are set, so the others keep
		/// their exact twips.</summary>
		internal void SetFieldRect(Field fld, Rectangle rc, SectionTypeEnum type)
		{
			Rectangle old = GetFieldRect(fld, true);
			// A negative type, or the field's current section, means the field has not moved to
			// another section.
			bool moved = (int)type >= 0 && type != fld.Section;
			if (moved)
				fld.Section = type;
			SectionInfo si = SI(fld.Section);
			// Converts the client rectangle to pixels relative to the band of the (possibly new)
			// section. The old position is shifted the same way below, so the two can be compared.
			rc.Offset(-ScrollPosition.X - si._rc.X, -ScrollPosition.Y - si._rc.Y);
			// Left and Top are always set when the section changes, since the old values were
			// relative to another band. Both are clamped at 0 so a field cannot start above or
			// left of its band.
			if (moved || rc.X != old.X - ScrollPosition.X - si._rc.X)
				fld.Left = Math.Max(0, ToTwipsX(rc.X));
			if (moved || rc.Y != old.Y - ScrollPosition.Y - si._rc.Y)
				fld.Top = Math.Max(0, ToTwipsY(rc.Y));
			if (rc.Width != old.Width)
				fld.Width = ToTwipsX(rc.Width);
			if (rc.Height != old.Height)
				fld.Height = ToTwipsY(rc.Height);
			Invalidate();
		}

		/// <summary>Renames a field that shares its name with another: the name's stem followed
		/// by the first free number.</summary>
		internal void EnsureUniqueName(Field fld)
		{
			if (!NameTaken(fld.Name, fld))
				return;
			// Strips only trailing digits: "Field12" becomes stem "Field", then tries Field1,
			// Field2, and so on, taking the first free name. An all-digit name gets an empty stem.
			string stem = fld.Name.TrimEnd('0', '1', '2', '3', '4', '5', '6', '7', '8', '9');
			// The loop ends once i passes the number of fields, because at most that many names
			// can be taken.
			for (int i = 1; ; i++)
			{
				string name = stem + i;
				if (!NameTaken(name, fld))
				{
					fld.Name = name;
					return;
				}
			}
		}

		bool NameTaken(string name, Field except)
		{
			// Compares names with ordinal, case-sensitive equality. Requires a report to be set.
			foreach (Field f in _report.Fields)
				if (f != except && f.Name == name)
					return true;
			return false;
		}

		internal void SetTempCursor(Cursor cursor)
		{
			CursorInternal = cursor;
		}

		internal void SaveUndoState()
		{
			_undoStack.SaveState();
		}

		#endregion

		#region helpers' API: selection

		internal void ClearSelection()
		{
			_selection.Clear();
			Invalidate();
		}

		internal bool IsFieldSelected(Field fld)
		{
			return _selection.Contains(fld);
		}

		internal void SelectField(Field fld, SelectCmd cmd)
		{
			bool selected = _selection.Contains(fld);
			// Toggle resolves to Select or Deselect based on whether the field is currently
			// selected.
			if (cmd == SelectCmd.Toggle)
				cmd = selected ? SelectCmd.Deselect : SelectCmd.Select;
			// Selecting an already selected field does not add it twice or move it to the end.
			if (cmd == SelectCmd.Select && !selected)
				_selection.Add(fld);
			else if (cmd == SelectCmd.Deselect && selected)
				_selection.Remove(fld);
			Invalidate();
		}

		/// <summary>Selects the field after (or before) the last selected one in reading order,
		/// wrapping around; with no selection, the first (or last) field.</summary>
		internal void ShiftSelection(bool backward)
		{
			if (_report == null || _report.Fields.Count == 0)
				return;
			ArrayList fields = new ArrayList();
			foreach (Field fld in _report.Fields)
				fields.Add(fld);
			fields.Sort(new FieldComparer(this));
			int n = fields.Count;
			// When the last selected field is not found in the list, i stays -1 and the search
			// starts from an end.
			int i = _selection.Count > 0 ? fields.IndexOf(_selection[_selection.Count - 1]) : -1;
			if (i < 0)
				i = backward ? n - 1 : 0;
			else
				i = (i + (backward ? n - 1 : 1)) % n;
			ClearSelection();
			SelectField((Field)fields[i], SelectCmd.Select);
		}

		/// <summary>Deletes the selected fields that no DeleteField handler keeps.</summary>
		internal void DeleteSelection()
		{
			// Loops over a copy, because removing from _selection inside the loop would disturb
			// enumeration. Fields whose deletion a handler cancels stay selected.
			foreach (Field fld in SelectedFields)
			{
				DeleteFieldEventArgs e = new DeleteFieldEventArgs(fld);
				if (DeleteField != null)
					DeleteField(this, e);
				if (!e.Cancel)
				{
					_report.Fields.Remove(fld);
					_selection.Remove(fld);
				}
			}
			Invalidate();
		}

		internal void OffsetSelection(int dx, int dy)
		{
			// Each field moves by the same pixel offset and stays in its own section. Its new
			// twips come from SetFieldRect, so only coordinates that changed are rewritten.
			foreach (Field fld in _selection)
			{
				Rectangle rc = GetFieldRect(fld, true);
				rc.Offset(dx, dy);
				SetFieldRect(fld, rc);
			}
		}

		internal void ResizeSelection(int dx, int dy)
		{
			foreach (Field fld in _selection)
			{
				Rectangle rc = GetFieldRect(fld, true);
				// Width and height are clamped at 0, so shrinking past zero stops at an empty
				// field instead of a negative size.
				rc.Width = Math.Max(0, rc.Width + dx);
				rc.Height = Math.Max(0, rc.Height + dy);
				SetFieldRect(fld, rc);
			}
		}

		#endregion

		#region helpers' API: editing text in place

		internal void StartEditingField()
		{
			StartEditing(null);
		}

		internal void StartEditingField(char c)
		{
			StartEditing(c.ToString());
		}

		// opens a text box over the last selected field, with its text or the typed text
		void StartEditing(string text)
		{
			if (_selection.Count == 0)
				return;
			// The editor is created on first use and reused afterwards. Losing focus commits the
			// edit, just as Enter does.
			if (_editor == null)
			{
				_editor = new TextBox();
				_editor.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
				_editor.KeyDown += new KeyEventHandler(EditorKeyDown);
				_editor.Leave += delegate { EndEditing(true); };
				Controls.Add(_editor);
			}
			// The last selected field is the one edited, matching the field that shows the
			// handles.
			_editField = (Field)_selection[_selection.Count - 1];
			Rectangle rc = GetFieldRect(_editField, true);
			_editor.Font = _editField.Font;
			_editor.Bounds = rc;
			_editor.Text = text != null ? text : _editField.Text;
			_editor.Visible = true;
			_editor.Focus();
			// Puts the caret after the text with nothing selected, so a first typed character is
			// kept and typing continues after it.
			_editor.Select(_editor.Text.Length, 0);
		}

		void EditorKeyDown(object sender, KeyEventArgs e)
		{
			// Marking the key handled stops Enter and Esc from reaching anything else once the
			// editor has closed.
			if (e.KeyCode == Keys.Enter || e.KeyCode == Keys.Escape)
			{
				EndEditing(e.KeyCode == Keys.Enter);
				e.Handled = true;
			}
		}

		// closes the editor; when committing a changed text, saves undo and sets the field's text
		void EndEditing(bool commit)
		{
			if (_editField == null)
				return;
			Field fld = _editField;
			// _editField is cleared before Focus(). Moving focus away raises the editor's Leave
			// event, which calls EndEditing(true) again; that call returns at once instead of
			// committing twice.
			_editField = null;
			_editor.Visible = false;
			Focus();
			// An unchanged text adds no undo entry. Undo state is saved before the text is set, so
			// undo restores the old text.
			if (commit && _editor.Text != fld.Text)
			{
				SaveUndoState();
				fld.Text = _editor.Text;
				FireValuesChanged();
			}
		}

		#endregion

		#region helpers' API: events

		internal bool FireResizeFieldSection(HitTestInfo ht)
		{
			// With no handler attached, resizing is allowed.
			if (ResizeFieldSection == null)
				return true;
			ResizeFieldSectionEventArgs e = new ResizeFieldSectionEventArgs(ht);
			ResizeFieldSection(this, e);
			return !e.Cancel;
		}

		/// <summary>Asks the host whether the selection may be moved and copied; false when
		/// neither.</summary>
		internal bool FireMoveCopyFields(out bool allowMove, out bool allowCopy)
		{
			MoveCopyFieldsEventArgs e = new MoveCopyFieldsEventArgs(SelectedFields);
			if (MoveCopyFields != null)
				MoveCopyFields(this, e);
			allowMove = e.AllowMove;
			allowCopy = e.AllowCopy;
			return allowMove || allowCopy;
		}

		/// <summary>Ends create-field mode and hands the dragged rectangle to the host.</summary>
		internal void FireCreateField(Rectangle rc)
		{
			// Create-field mode ends before the hit test. A drag that starts outside every section
			// still ends the mode and creates nothing.
			object info = _createFieldInfo;
			_createFieldInfo = null;
			SetTempCursor(null);
			HitTestInfo ht = HitTest(rc.X, rc.Y);
			if (ht.Section == null)
				return;
			// The section's band is shifted to client coordinates so the dragged rectangle can be
			// converted to twips measured from the band's top-left corner.
			Rectangle rcSec = SI(ht._sec)._rc;
			rcSec.Offset(ScrollPosition);
			CreateFieldEventArgs e = new CreateFieldEventArgs(info, ht.Section, rc,
				ToTwipsX(rc.X - rcSec.X), ToTwipsY(rc.Y - rcSec.Y), ToTwipsX(rc.Width), ToTwipsY(rc.Height));
			if (CreateField != null)
				CreateField(this, e);
			Invalidate();
		}

		internal void FireSelectionChanged()
		{
			// Clears the selection's dirty flag now that listeners are being told about the
			// change.
			_selection.IsDirty = false;
			Invalidate();
			if (SelectionChanged != null)
				SelectionChanged(this, EventArgs.Empty);
		}

		internal void FireValuesChanged()
		{
			Invalidate();
			if (ValuesChanged != null)
				ValuesChanged(this, EventArgs.Empty);
		}

		#endregion

		#region mouse and keyboard

		protected override void OnMouseDown(MouseEventArgs e)
		{
			base.OnMouseDown(e);
			// Clicking anywhere commits a pending in-place edit before the mouse handler acts.
			EndEditing(true);
			_mouseHandler.HandleDown(e);
		}

		protected override void OnMouseMove(MouseEventArgs e)
		{
			base.OnMouseMove(e);
			_mouseHandler.HandleMove(e);
		}

		protected override void OnMouseUp(MouseEventArgs e)
		{
			base.OnMouseUp(e);
			_mouseHandler.HandleUp(e);
		}

		protected override void OnDoubleClick(EventArgs e)
		{
			base.OnDoubleClick(e);
			_mouseHandler.HandleDoubleClick();
		}

		protected override void OnKeyDown(KeyEventArgs e)
		{
			base.OnKeyDown(e);
			// Keys already handled by KeyDown subscribers are not passed to the designer's own key
			// handling.
			if (!e.Handled)
				_keyboardHandler.HandleKeyDown(e);
		}

		protected override void OnKeyUp(KeyEventArgs e)
		{
			base.OnKeyUp(e);
			_keyboardHandler.HandleKeyUp(e);
		}

		protected override void OnKeyPress(KeyPressEventArgs e)
		{
			base.OnKeyPress(e);
			_keyboardHandler.HandleKeyPress(e);
		}

		protected override bool IsInputKey(Keys keyData)
		{
			// Claims the keys the keyboard handler wants, such as arrows, so they arrive at
			// OnKeyDown instead of moving focus.
			return _keyboardHandler.IsInputKey(keyData) || base.IsInputKey(keyData);
		}

		#endregion

		#region painting

		protected override void OnPaint(PaintEventArgs e)
		{
			base.OnPaint(e);
			if (_report == null)
				return;
			// the rulers' visibility may have changed the layout
			UpdateDimensions();
			Graphics g = e.Graphics;
			_ruler.DrawRulerHorz(g);

			Point scroll = ScrollPosition;
			// Every band has the first band's width, which is one column of the report.
			int width = SI(0)._rc.Width;
			foreach (SectionInfo si in _sectionCache)
			{
				// strip above the band, across the control
				Rectangle rc = si._rcHeader;
				rc.Offset(0, scroll.Y);
				rc.X = 0;
				// The strip spans the whole client width, or the full column width when that is
				// wider.
				rc.Width = Math.Max(ClientRectangle.Width, _cxRuler + _cols * width);
				string text = si._group != null ? si._section.Name + ": " + si.GroupCaption : si._section.Name;
				RenderSectionHeaderEventArgs he = new RenderSectionHeaderEventArgs(g, si._section, rc, text);
				if (RenderSectionHeader != null)
					RenderSectionHeader(this, he);
				if (!he.Handled)
				{
					// The section chosen as paste target gets a darker strip.
					bool paste = (int)si._section.Type == _pasteSection;
					DrawHeader(g, rc, paste ? SystemBrushes.ControlDark : null, paste);
					rc.X = _cxRuler + 4;
					g.DrawString(text, Font, SystemBrushes.ControlText, rc, _sfHeader);
				}

				// ruler and band; with several columns only the detail is one column wide
				rc = si._rc;
				rc.Offset(scroll);
				_ruler.DrawRulerVert(g, rc);
				bool detail = si._section.Type == SectionTypeEnum.Detail;
				// Non-detail sections are drawn across all columns. The detail covers only the
				// first column, and the loop below fills in the others.
				rc.Width = width * (detail ? 1 : _cols);
				g.FillRectangle(SystemBrushes.Window, rc);
				foreach (Field fld in si._section.Fields)
					DrawField(g, fld, GetFieldRect(fld, true), false);

				// the other columns of the detail show copies of its fields
				for (int col = 1; detail && col < _cols; col++)
				{
					rc.Offset(width, 0);
					g.FillRectangle(SystemBrushes.Control, rc);
					foreach (Field fld in si._section.Fields)
					{
						Rectangle rcFld = GetFieldRect(fld, true);
						rcFld.Offset(col * width, 0);
						DrawField(g, fld, rcFld, true);
					}
				}
			}

			// selection: an outline on each selected field, handles on the last one
			for (int i = 0; i < _selection.Count; i++)
			{
				Rectangle rc = GetFieldRect((Field)_selection[i], true);
				g.DrawRectangle(SystemPens.Highlight, rc.X, rc.Y, rc.Width, rc.Height);
				if (i == _selection.Count - 1)
					DrawHandles(g, rc);
			}
		}

		void DrawField(Graphics g, Field fld, Rectangle rc, bool copy)
		{
			RenderFieldEventArgs e = new RenderFieldEventArgs(g, fld, rc);
			if (RenderField != null && !copy)
				RenderField(this, e);
			if (e.Handled)
				return;
			using (Pen pen = new Pen(Color.Silver))
			{
				pen.DashStyle = DashStyle.Dot;
				// DrawRectangle covers width + 1 pixels, so 1 is subtracted to keep the dotted
				// outline inside rc. Zero-sized fields are clamped to 0.
				g.DrawRectangle(pen, rc.X, rc.Y, Math.Max(rc.Width - 1, 0), Math.Max(rc.Height - 1, 0));
			}
			g.DrawString(fld.Text, fld.Font, copy ? SystemBrushes.GrayText : SystemBrushes.WindowText, rc);
		}

		// the eight sizing handles that HitTestInfo finds
		static void DrawHandles(Graphics g, Rectangle rc)
		{
			// The three x and three y positions form a 3 × 3 grid. The centre is skipped, leaving
			// eight 5 × 5 squares centred on the corners and edge midpoints.
			int[] xs = { rc.Left, rc.Left + rc.Width / 2, rc.Right };
			int[] ys = { rc.Top, rc.Top + rc.Height / 2, rc.Bottom };
			for (int i = 0; i < 3; i++)
				for (int j = 0; j < 3; j++)
					if (i != 1 || j != 1)
						g.FillRectangle(SystemBrushes.Highlight, xs[i] - 2, ys[j] - 2, 5, 5);
		}

		#endregion
	}
}
