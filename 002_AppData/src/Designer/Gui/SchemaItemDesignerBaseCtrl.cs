using System;
using System.Windows.Forms;

namespace App.Data.Designer.Gui
{
	/// <summary>
	/// Base of the designer pages that edit one schema object: holds the object, the
	/// initialization flag, and finds the designer's main window.
	/// </summary>
	public class SchemaItemDesignerBaseCtrl : UserControl
	{
		private object schemaObject;
		private bool initDone = true;

		public virtual object SchemaObject
		{
			get { return schemaObject; }
			set { schemaObject = value; }
		}

		/// <summary>
		/// False while the page loads its object, so that the change events it raises are ignored.
		/// </summary>
		public bool InitDone
		{
			get { return initDone; }
			set { initDone = value; }
		}

		/// <summary>
		/// The main window that holds this page, or null when it is not shown in one.
		/// </summary>
		public MainForm MainForm
		{
			get { return FindForm() as MainForm; }
		}

		public void RefreshObjectInfo()
		{
			RefreshObjectInfo(false);
		}

		/// <summary>
		/// Shows the object's type and name as the page's caption; derived pages also reload
		/// their contents unless only the caption is asked for.
		/// </summary>
		public virtual void RefreshObjectInfo(bool captionOnly)
		{
			Text = schemaObject == null ? Consts.GetObjectName(null)
				: Consts.GetObjectTypeName(schemaObject) + " " + Consts.GetObjectName(schemaObject);
		}
	}
}
