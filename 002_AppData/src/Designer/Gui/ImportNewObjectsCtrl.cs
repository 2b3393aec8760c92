/*
 * Wraps a DoubleTreeViewCtrl and a hint label into one wizard page. It exposes the inner control's
 * source and destination trees as the available and selected trees, and passes caption and hint
 * text through to the inner controls.
 */
namespace App.Data.Designer.Gui
{
	using System.Drawing;

	using System.ComponentModel;
	using System.Windows.Forms;
	using App.Data.Designer.Common;

	public class ImportNewObjectsCtrl : System.Windows.Forms.UserControl
	{
		private DoubleTreeViewCtrl doubleTreeViewCtrl1;
		private System.Windows.Forms.Label labelBottom;

		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		public ImportNewObjectsCtrl()
		{
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();

			
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Component Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.doubleTreeViewCtrl1 = new App.Data.Designer.Common.DoubleTreeViewCtrl();
			this.labelBottom = new System.Windows.Forms.Label();
			this.SuspendLayout();
			// 
			// doubleTreeViewCtrl1
			// 
			this.doubleTreeViewCtrl1.Anchor = (((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
				| System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right);
			this.doubleTreeViewCtrl1.Location = new System.Drawing.Point(8, 8);
			this.doubleTreeViewCtrl1.Name = "doubleTreeViewCtrl1";
			this.doubleTreeViewCtrl1.Size = new System.Drawing.Size(488, 272);
			this.doubleTreeViewCtrl1.TabIndex = 1;
			// 
			// labelBottom
			// 
			this.labelBottom.Anchor = ((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right);
			this.labelBottom.Location = new System.Drawing.Point(16, 288);
			this.labelBottom.Name = "labelBottom";
			this.labelBottom.Size = new System.Drawing.Size(472, 23);
			this.labelBottom.TabIndex = 3;
			this.labelBottom.Text = "Press Finish to insert selected objects into schema. Press Cancel to exit.";
			// 
			// ImportNewObjectsCtrl
			// 
			this.Controls.AddRange(new System.Windows.Forms.Control[] {
																		  this.labelBottom,
																		  this.doubleTreeViewCtrl1});
			this.Name = "ImportNewObjectsCtrl";
			this.Size = new System.Drawing.Size(504, 312);
			this.ResumeLayout(false);

		}
		#endregion
		/// <summary>
		/// Source tree of the inner control; the import form fills it with candidate nodes.
		/// </summary>
		internal TreeView AvailableTreeView
		{
			get{return this.doubleTreeViewCtrl1.SrcTreeView;}
		}

		/// <summary>
		/// Destination tree; the import form reads the chosen nodes and their tags from it.
		/// </summary>
		internal TreeView SelectedTreeView
		{
			get{return this.doubleTreeViewCtrl1.DstTreeView;}
		}

		public string AvailableObjectsText
		{
			get{return this.doubleTreeViewCtrl1.AvailableObjects;}
			set{this.doubleTreeViewCtrl1.AvailableObjects = value;}
		}

		public string SelectedObjectsText
		{
			get{return this.doubleTreeViewCtrl1.SelectedObjects;}
			set{this.doubleTreeViewCtrl1.SelectedObjects = value;}
		}

		/// <summary>
		/// The import form sets this to tell the user whether Next or Finish comes.
		/// </summary>
		public string BottomText
		{
			get{return this.labelBottom.Text;}
			set{this.labelBottom.Text = value;}
		}
	}
}
