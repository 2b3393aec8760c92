/*
 * Shows a data set definition in a designer with a Diagram tab and a Properties tab, both bound to
 * the same DataSetDef held in dataSetDef. Assigning SchemaObject stores the object, passes it to
 * the diagram and the property grid, and refreshes the caption. Edits in the grid mark the schema
 * as modified, and a change to Name is checked before that happens.
 */
namespace App.Data.Designer.Gui
{
	using System;
	using System.Drawing;
	using System.ComponentModel;
	using System.Windows.Forms;
	using App.Data.SchemaObjects;

	public class DataSetDefDesignerCtrl : SchemaItemDesignerBaseCtrl
	{
		private System.Windows.Forms.TabControl tabControl1;
		private System.Windows.Forms.TabPage tabDiagram;
		private System.Windows.Forms.TabPage tabProperties;
		private System.Windows.Forms.Panel panel1;
		private App.Data.Designer.Gui.DiagramDesignerCtrl diagramDesigner;
		private System.Windows.Forms.PropertyGrid diagramProperties;

		private App.Data.SchemaObjects.DataSetDef dataSetDef;
		/// <summary> 
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components = null;

		public DataSetDefDesignerCtrl()
		{
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();
		}

		/// <summary> 
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing && (components != null) )
			{
				components.Dispose();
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
			this.tabControl1 = new System.Windows.Forms.TabControl();
			this.tabDiagram = new System.Windows.Forms.TabPage();
			this.diagramDesigner = new App.Data.Designer.Gui.DiagramDesignerCtrl();
			this.tabProperties = new System.Windows.Forms.TabPage();
			this.diagramProperties = new System.Windows.Forms.PropertyGrid();
			this.panel1 = new System.Windows.Forms.Panel();
			this.tabControl1.SuspendLayout();
			this.tabDiagram.SuspendLayout();
			this.tabProperties.SuspendLayout();
			this.SuspendLayout();
			// 
			// tabControl1
			// 
			this.tabControl1.Controls.Add(this.tabDiagram);
			this.tabControl1.Controls.Add(this.tabProperties);
			this.tabControl1.Dock = System.Windows.Forms.DockStyle.Fill;
			this.tabControl1.Name = "tabControl1";
			this.tabControl1.SelectedIndex = 0;
			this.tabControl1.Size = new System.Drawing.Size(452, 364);
			this.tabControl1.TabIndex = 0;
			// 
			// tabDiagram
			// 
			this.tabDiagram.Controls.Add(this.diagramDesigner);
			this.tabDiagram.Location = new System.Drawing.Point(4, 22);
			this.tabDiagram.Name = "tabDiagram";
			this.tabDiagram.Size = new System.Drawing.Size(444, 338);
			this.tabDiagram.TabIndex = 0;
			this.tabDiagram.Text = "Diagram";
			// 
			// diagramDesigner
			// 
			this.diagramDesigner.AllowDrop = true;
			this.diagramDesigner.ComplexEntityDesigner = null;
			this.diagramDesigner.ComplexEntityMode = false;
			this.diagramDesigner.DiagramMode = true;
			this.diagramDesigner.Dock = System.Windows.Forms.DockStyle.Fill;
			this.diagramDesigner.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.diagramDesigner.InitDone = false;
			this.diagramDesigner.Name = "diagramDesigner";
			this.diagramDesigner.SchemaObject = null;
			this.diagramDesigner.Size = new System.Drawing.Size(444, 338);
			this.diagramDesigner.StartingEntity = null;
			this.diagramDesigner.TabIndex = 0;
			// 
			// tabProperties
			// 
			this.tabProperties.Controls.Add(this.diagramProperties);
			this.tabProperties.Controls.Add(this.panel1);
			this.tabProperties.Location = new System.Drawing.Point(4, 22);
			this.tabProperties.Name = "tabProperties";
			this.tabProperties.Size = new System.Drawing.Size(444, 338);
			this.tabProperties.TabIndex = 1;
			this.tabProperties.Text = "Properties";
			// 
			// diagramProperties
			// 
			this.diagramProperties.CommandsVisibleIfAvailable = true;
			this.diagramProperties.Dock = System.Windows.Forms.DockStyle.Fill;
			this.diagramProperties.ImeMode = System.Windows.Forms.ImeMode.On;
			this.diagramProperties.LargeButtons = false;
			this.diagramProperties.LineColor = System.Drawing.SystemColors.ScrollBar;
			this.diagramProperties.Location = new System.Drawing.Point(0, 3);
			this.diagramProperties.Name = "diagramProperties";
			this.diagramProperties.PropertySort = System.Windows.Forms.PropertySort.Categorized;
			this.diagramProperties.Size = new System.Drawing.Size(444, 335);
			this.diagramProperties.TabIndex = 1;
			this.diagramProperties.Text = "PropertyGrid";
			this.diagramProperties.ViewBackColor = System.Drawing.SystemColors.Window;
			this.diagramProperties.ViewForeColor = System.Drawing.SystemColors.WindowText;
			this.diagramProperties.PropertyValueChanged += new PropertyValueChangedEventHandler(this.diagramProperties_PropertyValueChanged);
			// 
			// panel1
			// 
			this.panel1.Dock = System.Windows.Forms.DockStyle.Top;
			this.panel1.Name = "panel1";
			this.panel1.Size = new System.Drawing.Size(444, 3);
			this.panel1.TabIndex = 0;
			// 
			// DataSetDefDesignerCtrl
			// 
			this.Controls.Add(this.tabControl1);
			this.Name = "DataSetDefDesignerCtrl";
			this.Size = new System.Drawing.Size(452, 364);
			this.tabControl1.ResumeLayout(false);
			this.tabDiagram.ResumeLayout(false);
			this.tabProperties.ResumeLayout(false);
			this.ResumeLayout(false);
		}
		#endregion


		public DiagramDesignerCtrl DiagramDesigner
		{
			get{ return diagramDesigner; }
		}

		public override void RefreshObjectInfo(bool captionOnly)
		{
			base.RefreshObjectInfo(captionOnly);
			if(!captionOnly)
			{
				// InitDone is cleared while the diagram is reloaded and then set back to its
				// earlier value rather than forced to true, so code that checks it during the
				// reload sees it as false.
				bool init = this.InitDone;
				this.InitDone = false;

				this.RefreshDiagram();

				this.InitDone = init;
			}
		}

		#region Schema Management Actions

		public override object SchemaObject
		{
			get
			{
				return this.dataSetDef;
			}
			set
			{
				// A value that is not a DataSetDef makes the cast below throw; assigning the same
				// object again only reloads the diagram.
				if(value != this.dataSetDef)
				{
					this.dataSetDef = (App.Data.SchemaObjects.DataSetDef)value;
					base.SchemaObject = value;
					this.RefreshDiagram();
					this.diagramProperties.SelectedObject = this.dataSetDef;
					this.RefreshObjectInfo();
				}
				else
				{
					this.RefreshDiagram();
				}
			}
		}
	
		public void RefreshDiagram()
		{
			this.diagramDesigner.SchemaObject = dataSetDef;
		}
		#endregion

		#region Event handlers

		private void diagramProperties_PropertyValueChanged(object s, System.Windows.Forms.PropertyValueChangedEventArgs e)
		{
			// If ValidateName rejects the new name, the method returns without marking the schema
			// modified; any other property change always marks it.
			if(e.ChangedItem.PropertyDescriptor.Name == "Name")
			{
				if(!this.MainForm.Actions.ValidateName(dataSetDef, this.MainForm.Schema.DataSetDefs, e.OldValue))
					return;
			}
			this.MainForm.Actions.SetModified(true);
		}


		#endregion
	}
}
