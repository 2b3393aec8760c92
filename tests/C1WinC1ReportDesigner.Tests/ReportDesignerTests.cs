using System;
using System.Drawing;
using System.Reflection;
using System.Windows.Forms;
using C1.Win.C1Report;
using C1.Win.C1ReportDesigner;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace C1WinC1ReportDesigner.Tests
{
	// The designer on a shown form, driven through its own mouse and key handlers. The report's
	// sizes are whole pixels at 96 dpi (15 twips a pixel) and fields sit on the 12 px grid.
	// Layout (client pixels): rulers 19, a 19 px strip above each band, bands start at x 19 and
	// are 576 px wide. Bands: Header 38-78, PageHeader 97-117, group header 136-156,
	// Detail 175-215, group footer 234-254, PageFooter 273-293, Footer 312-332.
	public class ReportDesignerTests : IDisposable
	{
		class TestDesigner : C1ReportDesigner
		{
			public void Down(int x, int y) { OnMouseDown(new MouseEventArgs(MouseButtons.Left, 1, x, y, 0)); }
			public void Move(int x, int y) { OnMouseMove(new MouseEventArgs(MouseButtons.Left, 0, x, y, 0)); }
			public void Up(int x, int y) { OnMouseUp(new MouseEventArgs(MouseButtons.Left, 1, x, y, 0)); }
			public void Drag(int x0, int y0, int x1, int y1)
			{
				Down(x0, y0);
				Move((x0 + x1) / 2, (y0 + y1) / 2);
				Move(x1, y1);
				Up(x1, y1);
			}
			public void Wheel(int delta) { OnMouseWheel(new MouseEventArgs(MouseButtons.None, 0, 100, 100, delta)); }
			public void DoubleClickAt(int x, int y) { Down(x, y); Up(x, y); Down(x, y); OnDoubleClick(EventArgs.Empty); Up(x, y); }
			public void Type(char c) { OnKeyPress(new KeyPressEventArgs(c)); }
			public void Key(Keys keys) { OnKeyDown(new KeyEventArgs(keys)); }
			public void KeyUp(Keys keys) { OnKeyUp(new KeyEventArgs(keys)); }
		}

		Form _form = new Form();
		TestDesigner _designer = new TestDesigner();
		int _selectionChanged, _valuesChanged;

		public ReportDesignerTests()
		{
			C1Report rpt = new C1Report();
			rpt.Layout.Width = 8640;
			rpt.Groups.Add("Category", "CategoryName");
			SectionCollection s = rpt.Sections;
			s[SectionTypeEnum.Header].Height = 600;
			s[SectionTypeEnum.PageHeader].Height = 300;
			s[5].Height = 300;
			s[SectionTypeEnum.Detail].Height = 600;
			s[6].Height = 300;
			s[SectionTypeEnum.PageFooter].Height = 300;
			s[SectionTypeEnum.Footer].Height = 300;
			s[SectionTypeEnum.Header].Fields.Add("Title", "Title", 0, 180, 2880, 300);
			// detail fields at x 19, 139, 259, 379 and y 187, 96 x 20 px
			foreach (string name in new[] { "A", "B", "C", "D" })
				s[SectionTypeEnum.Detail].Fields.Add(name, name, 1800 * (name[0] - 'A'), 180, 1440, 300);

			_form.ClientSize = new Size(800, 600);
			_designer.Dock = DockStyle.Fill;
			_form.Controls.Add(_designer);
			_form.Show();
			_designer.Report = rpt;
			_designer.SelectionChanged += delegate { _selectionChanged++; };
			_designer.ValuesChanged += delegate { _valuesChanged++; };
			Application.DoEvents();
		}

		public void Dispose()
		{
			SetModifier(Keys.Shift, false);
			SetModifier(Keys.Control, false);
			_form.Dispose();
		}

		Field F(string name)
		{
			foreach (Field f in _designer.Report.Fields)
				if (f.Name == name)
					return f;
			return null;
		}

		string Selected()
		{
			return string.Join(",", Array.ConvertAll(_designer.SelectedFields, f => f.Name));
		}

		// Control.ModifierKeys reads Mono's keyboard state table (shift 0x10, control 0x11)
		static void SetModifier(Keys key, bool down)
		{
			Assembly asm = typeof(Control).Assembly;
			object kb = asm.GetType("System.Windows.Forms.XplatUIX11").GetField("Keyboard", BindingFlags.Static | BindingFlags.NonPublic).GetValue(null);
			byte[] state = (byte[])kb.GetType().GetField("key_state_table", BindingFlags.Instance | BindingFlags.NonPublic).GetValue(kb);
			state[key == Keys.Shift ? 0x10 : 0x11] = (byte)(down ? 0x80 : 0);
		}

		[Fact]
		public void HitTestFindsRulersBandsFieldsHandlesAndEdges()
		{
			Assert.Equal(HitCodeEnum.RulerHorz, _designer.HitTest(100, 5).Code);
			Assert.Equal(HitCodeEnum.RulerVert, _designer.HitTest(5, 195).Code);

			HitTestInfo ht = _designer.HitTest(67, 197);
			Assert.Equal(HitCodeEnum.Field, ht.Code);
			Assert.Equal("A", ht.Field.Name);
			Assert.Equal(SectionTypeEnum.Detail, ht.Section.Type);

			ht = _designer.HitTest(125, 180);
			Assert.Equal(HitCodeEnum.Section, ht.Code);
			Assert.Null(ht.Field);
			Assert.Equal(HitCodeEnum.SectionHdr, _designer.HitTest(300, 165).Code);
			Assert.Equal(HitCodeEnum.Empty, _designer.HitTest(700, 195).Code);
			Assert.Equal(HitCodeEnum.EdgeRight, _designer.HitTest(596, 195).Code);

			// a band's bottom edge, from inside it and from the strip just below
			ht = _designer.HitTest(300, 214);
			Assert.Equal(HitCodeEnum.EdgeBottom, ht.Code);
			Assert.Equal(SectionTypeEnum.Detail, ht.Section.Type);
			ht = _designer.HitTest(300, 217);
			Assert.Equal(HitCodeEnum.EdgeBottom, ht.Code);
			Assert.Equal(SectionTypeEnum.Detail, ht.Section.Type);
			ht = _designer.HitTest(300, 80);
			Assert.Equal(HitCodeEnum.EdgeBottom, ht.Code);
			Assert.Equal(SectionTypeEnum.Header, ht.Section.Type);

			// handles belong to the last selected field only
			Assert.Equal(HitHandleFlags.None, _designer.HitTest(115, 207).HitHandleFlags);
			_designer.Down(67, 197);
			_designer.Up(67, 197);
			ht = _designer.HitTest(115, 207);
			Assert.Equal(HitCodeEnum.Field, ht.Code);
			Assert.Equal(HitHandleFlags.Right | HitHandleFlags.Bottom, ht.HitHandleFlags);
			Assert.Equal(HitHandleFlags.Left | HitHandleFlags.CenterV, _designer.HitTest(19, 197).HitHandleFlags);
		}

		[Fact]
		public void ClickShiftClickAndRubberBandSelect()
		{
			_designer.Down(67, 197);
			_designer.Up(67, 197);
			Assert.Equal("A", Selected());
			Assert.True(_selectionChanged > 0);

			SetModifier(Keys.Shift, true);
			_designer.Down(307, 197);
			_designer.Up(307, 197);
			Assert.Equal("A,C", Selected());
			_designer.Down(67, 197);
			_designer.Up(67, 197);
			Assert.Equal("C", Selected());
			SetModifier(Keys.Shift, false);

			// a click on an empty spot clears, a rubber band selects what it touches
			_designer.Down(125, 180);
			_designer.Up(125, 180);
			Assert.Equal("", Selected());
			_designer.Drag(237, 180, 60, 200);
			Assert.Equal("A,B", Selected());
		}

		[Fact]
		public void DragMovesFieldsOnTheGridAndCtrlDragCopies()
		{
			_designer.Drag(187, 197, 227, 197);
			Assert.Equal(2340, F("B").Left, 3);
			Assert.Equal(180, F("B").Top, 3);
			Assert.Equal(1, _valuesChanged);

			// a move under the 4 px threshold is a click
			_designer.Drag(67, 197, 69, 198);
			Assert.Equal(0, F("A").Left);

			// the centre of a selected field is no handle: it drags too
			_designer.Down(67, 197);
			_designer.Up(67, 197);
			Assert.Equal(HitHandleFlags.None, _designer.HitTest(67, 197).HitHandleFlags);

			// Ctrl drops a copy into the group footer; the original stays
			SetModifier(Keys.Control, true);
			_designer.Drag(67, 197, 67, 245);
			SetModifier(Keys.Control, false);
			Assert.Equal(6, _designer.Report.Fields.Count);
			Assert.Equal(SectionTypeEnum.Detail, F("A").Section);
			Field copy = _designer.SelectedFields[0];
			Assert.Equal("A1", copy.Name);
			Assert.Equal((SectionTypeEnum)6, copy.Section);
			Assert.Equal(0, copy.Left);
		}

		[Fact]
		public void DraggingAHandleResizesTheField()
		{
			_designer.Down(67, 197);
			_designer.Up(67, 197);
			_designer.Drag(115, 207, 138, 212);
			Assert.Equal(1800, F("A").Width, 3);
			Assert.Equal(360, F("A").Height, 3);
			Assert.Equal(0, F("A").Left);

			// the left handle moves the left edge and keeps the right one
			_designer.Drag(19, 197, 43, 197);
			Assert.Equal(360, F("A").Left, 3);
			Assert.Equal(1440, F("A").Width, 3);
		}

		[Fact]
		public void KeysMoveResizeTabAndDeleteWithOneUndoStepPerKey()
		{
			_designer.Down(67, 197);
			_designer.Up(67, 197);
			_valuesChanged = 0;

			// a held arrow: moves 1 px a repeat, one undo step and one change event on key up
			_designer.Key(Keys.Right);
			_designer.Key(Keys.Right);
			_designer.KeyUp(Keys.Right);
			Assert.Equal(30, F("A").Left, 3);
			Assert.Equal(1, _valuesChanged);
			_designer.Key(Keys.Down | Keys.Shift);
			_designer.KeyUp(Keys.Down);
			Assert.Equal(255, F("A").Top, 3);
			_designer.Key(Keys.Right | Keys.Control);
			_designer.KeyUp(Keys.Right);
			Assert.Equal(1455, F("A").Width, 3);
			_designer.UndoStack.Undo();
			_designer.UndoStack.Undo();
			Assert.Equal(1440, F("A").Width, 3);
			Assert.Equal(180, F("A").Top, 3);
			_designer.UndoStack.Undo();
			Assert.Equal(0, F("A").Left);

			// Tab goes in reading order and wraps; Shift+Tab goes back
			_designer.Key(Keys.Tab);
			Assert.Equal("Title", Selected());
			_designer.Key(Keys.Tab);
			Assert.Equal("A", Selected());
			_designer.Key(Keys.Tab | Keys.Shift);
			_designer.Key(Keys.Tab | Keys.Shift);
			_designer.KeyUp(Keys.Tab);
			Assert.Equal("D", Selected());

			_designer.Key(Keys.Delete);
			_designer.KeyUp(Keys.Delete);
			Assert.Null(F("D"));
			Assert.Equal("", Selected());
			_designer.UndoStack.Undo();
			Assert.NotNull(F("D"));
		}

		[Fact]
		public void DoubleClickSizesToTextOrEditsAndTypingEditsInPlace()
		{
			_designer.Down(40, 197);
			_designer.Up(40, 197);
			_designer.DoubleClickAt(115, 207);
			Assert.InRange(F("A").Width, 15, 600);
			Assert.InRange(F("A").Height, 15, 299);

			// typing opens an editor over the field; a click elsewhere commits it
			_designer.Down(307, 197);
			_designer.Up(307, 197);
			_designer.Type('Q');
			TextBox editor = null;
			foreach (Control c in _designer.Controls)
				if (c is TextBox && c.Visible)
					editor = (TextBox)c;
			Assert.Equal("Q", editor.Text);
			editor.Text = "Qty";
			_designer.Down(125, 180);
			Assert.False(editor.Visible);
			Assert.Equal("Qty", F("C").Text);

			// a double click inside the field edits its text
			_designer.DoubleClickAt(287, 197);
			Assert.True(editor.Visible);
			Assert.Equal("Qty", editor.Text);
			_designer.UndoStack.Undo();
			Assert.Equal("C", F("C").Text);
		}

		[Fact]
		public void UndoAndRedoRestoreFieldPositions()
		{
			Assert.False(_designer.UndoStack.CanUndo);
			// undo and redo before any change leave the history as it was
			Assert.False(_designer.UndoStack.Undo());
			Assert.False(_designer.UndoStack.Redo());
			_designer.Drag(187, 197, 227, 197);
			_designer.Drag(187 + 36, 197, 187 + 36, 197 + 48);
			Assert.Equal((SectionTypeEnum)6, F("B").Section);

			// nothing to redo yet: the stack stays where it is
			Assert.False(_designer.UndoStack.Redo());
			Assert.True(_designer.UndoStack.Undo());
			Assert.Equal(SectionTypeEnum.Detail, F("B").Section);
			Assert.Equal(2340, F("B").Left, 3);
			Assert.True(_designer.UndoStack.Undo());
			Assert.Equal(1800, F("B").Left, 3);
			Assert.False(_designer.UndoStack.CanUndo);

			Assert.True(_designer.UndoStack.Redo());
			Assert.Equal(2340, F("B").Left, 3);
			Assert.True(_designer.UndoStack.Redo());
			Assert.Equal((SectionTypeEnum)6, F("B").Section);
			Assert.False(_designer.UndoStack.CanRedo);
		}

		[Fact]
		public void DraggingTheRightEdgeAndABottomEdgeResizesTheReport()
		{
			_designer.Drag(596, 195, 643, 195);
			Assert.Equal(9345, _designer.Report.Layout.Width, 3);

			_designer.Drag(300, 215, 300, 211);
			Assert.Equal(540, _designer.Report.Sections[SectionTypeEnum.Detail].Height, 3);

			// a band does not shrink past its fields (Title ends at 480 twips)
			_designer.Drag(300, 80, 300, 50);
			Assert.Equal(480, _designer.Report.Sections[SectionTypeEnum.Header].Height, 3);
			Assert.Equal(3, _valuesChanged);
		}

		[Fact]
		public void WheelScrollsAndHitsAndSizingFollowTheScrollPosition()
		{
			_form.ClientSize = new Size(800, 200);
			Application.DoEvents();
			_designer.Wheel(-120);
			int sy = _designer.ScrollPosition.Y;
			Assert.True(sy < 0);
			Assert.Equal(0, _designer.ScrollPosition.X);
			Assert.Equal("A", _designer.HitTest(40, 197 + sy).Field.Name);

			// the top handle stops at the top of the band on screen
			_designer.Down(40, 197 + sy);
			_designer.Up(40, 197 + sy);
			_designer.Drag(67, 187 + sy, 67, 165 + sy);
			Assert.Equal(0, F("A").Top, 3);
			Assert.Equal(480, F("A").Height, 3);

			// scrolled on to the detail band's top: a field dragged up stops there, not lower
			_designer.Wheel(-120);
			sy = _designer.ScrollPosition.Y;
			_designer.Drag(187, 197 + sy, 187, 185 + sy);
			Assert.Equal(0, F("B").Top, 3);

			_designer.Wheel(240);
			Assert.Equal(0, _designer.ScrollPosition.Y);
		}

		[Fact]
		public void CreateFieldModeRaisesCreateFieldWithTheDraggedRectangle()
		{
			CreateFieldEventArgs args = null;
			_designer.CreateField += (s, e) => args = e;
			_designer.CreateFieldInfo = "TextField";
			_designer.Drag(405, 198, 498, 212);

			Assert.NotNull(args);
			Assert.Equal("TextField", args.FieldInfo);
			Assert.Equal(SectionTypeEnum.Detail, args.Section.Type);
			Assert.Equal(new Rectangle(403, 199, 96, 12), args.Bounds);
			Assert.Equal(5760, args.Left, 3);
			Assert.Equal(360, args.Top, 3);
			Assert.Equal(1440, args.Width, 3);
			Assert.Equal(180, args.Height, 3);
			Assert.Null(_designer.CreateFieldInfo);
			Assert.Equal(5, _designer.Report.Fields.Count);
		}
	}
}
