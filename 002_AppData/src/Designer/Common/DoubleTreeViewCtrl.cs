using System;
using System.Drawing;
using System.Windows.Forms;

namespace App.Data.Designer.Common
{
	/// <summary>
	/// Two trees side by side, available objects on the left and selected ones on the right,
	/// with buttons that move the checked nodes between them (tags and child nodes included).
	/// </summary>
	public class DoubleTreeViewCtrl : UserControl
	{
		private Label labelSrc = new Label();
		private Label labelDst = new Label();
		private TreeView srcTreeView = new TreeView();
		private TreeView dstTreeView = new TreeView();
		private Button buttonAdd = new Button();
		private Button buttonRemove = new Button();

		public DoubleTreeViewCtrl()
		{
			labelSrc.SetBounds(0, 0, 240, 18);
			labelDst.SetBounds(300, 0, 240, 18);
			srcTreeView.SetBounds(0, 20, 240, 260);
			dstTreeView.SetBounds(300, 20, 240, 260);
			srcTreeView.CheckBoxes = dstTreeView.CheckBoxes = true;
			buttonAdd.Text = ">";
			buttonAdd.SetBounds(250, 100, 40, 24);
			buttonRemove.Text = "<";
			buttonRemove.SetBounds(250, 140, 40, 24);
			buttonAdd.Click += delegate { MoveChecked(srcTreeView, dstTreeView); };
			buttonRemove.Click += delegate { MoveChecked(dstTreeView, srcTreeView); };
			Controls.AddRange(new Control[] { labelSrc, labelDst, srcTreeView, dstTreeView, buttonAdd, buttonRemove });
			Size = new Size(540, 280);
		}

		public TreeView SrcTreeView
		{
			get { return srcTreeView; }
		}

		public TreeView DstTreeView
		{
			get { return dstTreeView; }
		}

		/// <summary>The caption above the available objects.</summary>
		public string AvailableObjects
		{
			get { return labelSrc.Text; }
			set { labelSrc.Text = value; }
		}

		/// <summary>The caption above the selected objects.</summary>
		public string SelectedObjects
		{
			get { return labelDst.Text; }
			set { labelDst.Text = value; }
		}

		private static void MoveChecked(TreeView from, TreeView to)
		{
			for (int i = from.Nodes.Count - 1; i >= 0; i--)
			{
				TreeNode node = from.Nodes[i];
				if (!node.Checked)
					continue;
				node.Checked = false;
				from.Nodes.RemoveAt(i);
				to.Nodes.Add(node);
			}
		}
	}
}
