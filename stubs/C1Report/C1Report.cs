// Stand-in for the C1.Win.C1Report report engine: only the report object model that the report
// designer (004) calls - the report, its layout, sections, groups and fields, and a deep CopyFrom.
// The engine's rendering, data binding and printing are not rebuilt. Sizes are in twips.
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;

namespace C1.Win.C1Report
{
	/// <summary>Section types; the value is the index in <see cref="C1Report.Sections"/>.
	/// Group i has its header at 5 + 2i and its footer at 6 + 2i.</summary>
	public enum SectionTypeEnum
	{
		Header = 0,
		PageHeader = 1,
		Detail = 2,
		PageFooter = 3,
		Footer = 4,
	}

	/// <summary>A report definition: layout, sections, groups and fields.</summary>
	public class C1Report : Component
	{
		internal ArrayList _fields = new ArrayList();
		Layout _layout = new Layout();
		SectionCollection _sections;
		GroupCollection _groups;
		FieldCollection _allFields;

		public C1Report()
		{
			_sections = new SectionCollection(this);
			_groups = new GroupCollection(this);
			_allFields = new FieldCollection(this, null);
		}

		/// <summary>All fields of the report, in every section.</summary>
		public FieldCollection Fields { get { return _allFields; } }
		public SectionCollection Sections { get { return _sections; } }
		public GroupCollection Groups { get { return _groups; } }
		public Layout Layout { get { return _layout; } }

		/// <summary>Makes this report a deep copy of another: layout, groups, sections and fields.</summary>
		public void CopyFrom(C1Report source)
		{
			_layout.CopyFrom(source._layout);
			_groups._list.Clear();
			foreach (Group g in source._groups._list)
				_groups._list.Add(new Group(g.Name, g.GroupBy));
			_sections._list.Clear();
			foreach (Section s in source._sections._list)
			{
				Section copy = new Section(this, s.Type, s.Name);
				copy.Height = s.Height;
				_sections._list.Add(copy);
			}
			_fields.Clear();
			foreach (Field f in source._fields)
				_fields.Add(f.Clone());
		}
	}

	/// <summary>Page and column layout of a report.</summary>
	public class Layout
	{
		double _width = 8640;
		Size _pageSize = new Size(12240, 15840);		// Letter
		double _marginLeft = 1440, _marginRight = 1440;
		int _columns = 1;

		/// <summary>Width of the report (of one column), in twips.</summary>
		public double Width { get { return _width; } set { _width = value; } }
		/// <summary>Size of the page, in twips.</summary>
		public Size PageSize { get { return _pageSize; } }
		public double MarginLeft { get { return _marginLeft; } }
		public double MarginRight { get { return _marginRight; } }
		/// <summary>Number of columns the detail section is printed in.</summary>
		public int Columns { get { return _columns; } }

		internal void CopyFrom(Layout l)
		{
			_width = l._width;
			_pageSize = l._pageSize;
			_marginLeft = l._marginLeft;
			_marginRight = l._marginRight;
			_columns = l._columns;
		}
	}

	/// <summary>A band of the report; its fields are those whose Section is its type.</summary>
	public class Section
	{
		C1Report _report;
		SectionTypeEnum _type;
		string _name;
		double _height;

		internal Section(C1Report report, SectionTypeEnum type, string name)
		{
			_report = report;
			_type = type;
			_name = name;
		}

		public string Name { get { return _name; } }
		public SectionTypeEnum Type { get { return _type; } }
		/// <summary>Height of the section, in twips.</summary>
		public double Height { get { return _height; } set { _height = value; } }
		/// <summary>The fields in this section.</summary>
		public FieldCollection Fields { get { return new FieldCollection(_report, this); } }
	}

	/// <summary>The report's sections, indexed by <see cref="SectionTypeEnum"/>.</summary>
	public class SectionCollection : IEnumerable
	{
		internal ArrayList _list = new ArrayList();

		internal SectionCollection(C1Report report)
		{
			string[] names = { "Header", "PageHeader", "Detail", "PageFooter", "Footer" };
			for (int i = 0; i < names.Length; i++)
				_list.Add(new Section(report, (SectionTypeEnum)i, names[i]));
		}

		public int Count { get { return _list.Count; } }
		public Section this[int index] { get { return (Section)_list[index]; } }
		public Section this[SectionTypeEnum type] { get { return (Section)_list[(int)type]; } }
		public IEnumerator GetEnumerator() { return _list.GetEnumerator(); }
	}

	/// <summary>A grouping level; it owns a header and a footer section.</summary>
	public class Group
	{
		string _name, _groupBy;

		internal Group(string name, string groupBy)
		{
			_name = name;
			_groupBy = groupBy;
		}

		public string Name { get { return _name; } }
		/// <summary>The expression the records are grouped by.</summary>
		public string GroupBy { get { return _groupBy; } }
	}

	/// <summary>The report's groups, outermost first.</summary>
	public class GroupCollection : IEnumerable
	{
		internal ArrayList _list = new ArrayList();
		C1Report _report;

		internal GroupCollection(C1Report report)
		{
			_report = report;
		}

		public int Count { get { return _list.Count; } }
		public Group this[int index] { get { return (Group)_list[index]; } }
		public IEnumerator GetEnumerator() { return _list.GetEnumerator(); }

		/// <summary>Adds a group and its header and footer sections (5 + 2i and 6 + 2i).</summary>
		public Group Add(string name, string groupBy)
		{
			Group g = new Group(name, groupBy);
			int k = 5 + 2 * _list.Count;
			_list.Add(g);
			_report.Sections._list.Add(new Section(_report, (SectionTypeEnum)k, name + "_Header"));
			_report.Sections._list.Add(new Section(_report, (SectionTypeEnum)(k + 1), name + "_Footer"));
			return g;
		}
	}

	/// <summary>A field placed on a section: text, font and position in twips.</summary>
	public class Field
	{
		string _name, _text = string.Empty;
		Font _font = new Font("Arial", 9);
		double _left, _top, _width, _height;
		SectionTypeEnum _section;

		internal Field(SectionTypeEnum section)
		{
			_section = section;
		}

		public string Name { get { return _name; } set { _name = value; } }
		public string Text { get { return _text; } set { _text = value; } }
		public Font Font { get { return _font; } set { if (value != null) _font = value; } }
		public double Left { get { return _left; } set { _left = value; } }
		public double Top { get { return _top; } set { _top = value; } }
		public double Width { get { return _width; } set { _width = value; } }
		public double Height { get { return _height; } set { _height = value; } }
		/// <summary>The section the field belongs to; setting it moves the field there.</summary>
		public SectionTypeEnum Section { get { return _section; } set { _section = value; } }

		internal Field Clone()
		{
			Field f = (Field)MemberwiseClone();
			f._font = (Font)_font.Clone();
			return f;
		}
	}

	/// <summary>The fields of a report, or of one of its sections.</summary>
	public class FieldCollection : IEnumerable
	{
		C1Report _report;
		Section _section;		// null: every field of the report

		internal FieldCollection(C1Report report, Section section)
		{
			_report = report;
			_section = section;
		}

		ArrayList List()
		{
			if (_section == null)
				return _report._fields;
			ArrayList list = new ArrayList();
			foreach (Field f in _report._fields)
				if (f.Section == _section.Type)
					list.Add(f);
			return list;
		}

		public int Count { get { return List().Count; } }
		public Field this[int index] { get { return (Field)List()[index]; } }
		public IEnumerator GetEnumerator() { return List().GetEnumerator(); }

		/// <summary>Adds a copy of a field, in the same section as the field.</summary>
		public Field Add(Field template)
		{
			Field f = template.Clone();
			_report._fields.Add(f);
			return f;
		}

		/// <summary>Adds a new field to this collection's section (the Detail section for the
		/// report's collection).</summary>
		public Field Add(string name, string text, double left, double top, double width, double height)
		{
			Field f = new Field(_section != null ? _section.Type : SectionTypeEnum.Detail);
			f.Name = name;
			f.Text = text;
			f.Left = left;
			f.Top = top;
			f.Width = width;
			f.Height = height;
			_report._fields.Add(f);
			return f;
		}

		public void Remove(Field field)
		{
			_report._fields.Remove(field);
		}
	}
}
