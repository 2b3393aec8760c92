using System;
using System.Drawing;
using C1.Win.C1Report;
using C1.Win.C1ReportDesigner.Util;

namespace C1.Win.C1ReportDesigner
{
	#region ResizeFieldSection

	/// <summary>
	/// The event delegate sent by the ResizeFieldSection event.
	/// </summary>
	public delegate void ResizeFieldSectionEventHandler(object sender, ResizeFieldSectionEventArgs e);

	/// <summary>
	/// Sent before a field or section is resized (and while the mouse hovers over a resizing
	/// edge); set Cancel to forbid it.
	/// </summary>
	public class ResizeFieldSectionEventArgs : EventArgs
	{
		HitTestInfo _hitTestInfo;
		bool _cancel;

		public ResizeFieldSectionEventArgs(HitTestInfo hitTestInfo)
		{
			_hitTestInfo = hitTestInfo;
		}

		/// <summary>Where the mouse is: the hit code, handles, field and section.</summary>
		public HitTestInfo HitTestInfo { get { return _hitTestInfo; } }

		/// <summary>The field being resized, or null for the report width or a section height.</summary>
		public Field Field { get { return _hitTestInfo.Field; } }

		/// <summary>The section under the mouse.</summary>
		public Section Section { get { return _hitTestInfo.Section; } }

		public bool Cancel { get { return _cancel; } set { _cancel = value; } }
	}

	#endregion ResizeFieldSection

	#region CreateField

	/// <summary>
	/// The event delegate sent by the CreateField event.
	/// </summary>
	public delegate void CreateFieldEventHandler(object sender, CreateFieldEventArgs e);

	/// <summary>
	/// Sent when the user has dragged the rectangle of a new field in create-field mode.
	/// </summary>
	public class CreateFieldEventArgs : EventArgs
	{
		object _fieldInfo;
		Section _section;
		Rectangle _bounds;
		double _left, _top, _width, _height;

		public CreateFieldEventArgs(object fieldInfo, Section section, Rectangle bounds, double left, double top, double width, double height)
		{
			_fieldInfo = fieldInfo;
			_section = section;
			_bounds = bounds;
			_left = left;
			_top = top;
			_width = width;
			_height = height;
		}

		/// <summary>The object given to CreateFieldInfo: what kind of field to create.</summary>
		public object FieldInfo { get { return _fieldInfo; } }

		/// <summary>The section where the rectangle starts.</summary>
		public Section Section { get { return _section; } }

		/// <summary>The dragged rectangle, in client pixels.</summary>
		public Rectangle Bounds { get { return _bounds; } }

		/// <summary>The dragged rectangle in twips, relative to the section.</summary>
		public double Left { get { return _left; } }
		public double Top { get { return _top; } }
		public double Width { get { return _width; } }
		public double Height { get { return _height; } }
	}

	#endregion CreateField

	#region DeleteField

	/// <summary>
	/// The event delegate fired by the DeleteField event.
	/// </summary>
	public delegate void DeleteFieldEventHandler(object sender, DeleteFieldEventArgs e);

	/// <summary>
	/// Sent before a selected field is deleted; set Cancel to keep it.
	/// </summary>
	public class DeleteFieldEventArgs : EventArgs
	{
		Field _field;
		bool _cancel;

		public DeleteFieldEventArgs(Field field)
		{
			_field = field;
		}

		public Field Field { get { return _field; } }
		public bool Cancel { get { return _cancel; } set { _cancel = value; } }
	}

	#endregion DeleteField

	#region MoveCopyFields

	/// <summary>
	/// The event delegate sent by the MoveCopyFields event.
	/// </summary>
	public delegate void MoveCopyFieldsEventHandler(object sender, MoveCopyFieldsEventArgs e);

	/// <summary>
	/// Sent before the selected fields are dragged; say whether they may be moved and copied.
	/// </summary>
	public class MoveCopyFieldsEventArgs : EventArgs
	{
		Field[] _fields;
		bool _allowMove = true;
		bool _allowCopy = true;

		public MoveCopyFieldsEventArgs(Field[] fields)
		{
			_fields = fields;
		}

		public Field[] Fields { get { return _fields; } }
		public bool AllowMove { get { return _allowMove; } set { _allowMove = value; } }
		public bool AllowCopy { get { return _allowCopy; } set { _allowCopy = value; } }
	}

	#endregion

	#region RenderField

	/// <summary>
	/// The event delegate sent by the RenderField event.
	/// </summary>
	public delegate void RenderFieldEventHandler(object sender, RenderFieldEventArgs e);

	/// <summary>
	/// Sent before a field is painted; set Handled when the handler has painted it.
	/// </summary>
	public class RenderFieldEventArgs : EventArgs
	{
		Graphics _graphics;
		Field _field;
		Rectangle _bounds;
		bool _handled;

		public RenderFieldEventArgs(Graphics graphics, Field field, Rectangle bounds)
		{
			_graphics = graphics;
			_field = field;
			_bounds = bounds;
		}

		public Graphics Graphics { get { return _graphics; } }
		public Field Field { get { return _field; } }
		public Rectangle Bounds { get { return _bounds; } }
		public bool Handled { get { return _handled; } set { _handled = value; } }
	}

	#endregion RenderField

	#region RenderSectionHeader

	/// <summary>
	/// The event delegate sent by the RenderSectionHeader event.
	/// </summary>
	public delegate void RenderSectionHeaderEventHandler(object sender, RenderSectionHeaderEventArgs e);

	/// <summary>
	/// Sent before the strip above a section is painted; set Handled when the handler has
	/// painted it.
	/// </summary>
	public class RenderSectionHeaderEventArgs : EventArgs
	{
		Graphics _graphics;
		Section _section;
		Rectangle _bounds;
		string _text;
		bool _handled;

		public RenderSectionHeaderEventArgs(Graphics graphics, Section section, Rectangle bounds, string text)
		{
			_graphics = graphics;
			_section = section;
			_bounds = bounds;
			_text = text;
		}

		public Graphics Graphics { get { return _graphics; } }
		public Section Section { get { return _section; } }
		public Rectangle Bounds { get { return _bounds; } }
		/// <summary>The caption of the strip.</summary>
		public string Text { get { return _text; } }
		public bool Handled { get { return _handled; } set { _handled = value; } }
	}

	#endregion RenderSectionHeader


}
