using System;
using System.ComponentModel;
using System.Xml.Serialization;

namespace App.Data.Designer
{
	/// <summary>
	/// Where the designer draws a table or table view: its position and size on the diagram.
	/// </summary>
	public class DesignTimeInfo
	{
		private int left;
		private int top;
		private int width;
		private int height;
		private App.Data.SchemaObjects.Table table;

		/// <summary>The table view the information belongs to, when it belongs to one.</summary>
		internal object context;

		[XmlAttribute, DefaultValue(0)]
		public int Left
		{
			get { return left; }
			set { left = value; }
		}

		[XmlAttribute, DefaultValue(0)]
		public int Top
		{
			get { return top; }
			set { top = value; }
		}

		[XmlAttribute, DefaultValue(0)]
		public int Width
		{
			get { return width; }
			set { width = value; }
		}

		[XmlAttribute, DefaultValue(0)]
		public int Height
		{
			get { return height; }
			set { height = value; }
		}

		/// <summary>The table the information belongs to, when it belongs to one.</summary>
		[XmlIgnore, Browsable(false)]
		internal App.Data.SchemaObjects.Table Table
		{
			get { return table; }
			set { table = value; }
		}
	}
}
