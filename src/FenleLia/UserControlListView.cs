/*
 * Provides a reusable list editor: an owner-drawn details ListView filling the control, above a
 * bottom panel of Up, Down, Add, Edit and Delete buttons. Up and Down move the first selected row
 * by one place and then raise the sort event, so the host can read the new order. Add and Edit
 * only raise events, leaving the actual work to the host. Delete uses its event if one is
 * attached; otherwise it asks for confirmation and removes the selected rows itself. The
 * properties expose each child control so the host can add columns, fill items or hide buttons.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using System.Drawing;

namespace FenleLia
{
	public class UserControlListView : System.Windows.Forms.UserControl
	{
		/// <summary>
		/// The delegates carry no arguments, so a handler that needs the affected items has to look
		/// at ListViewCtrl.
		/// </summary>
		public delegate void OnAddListViewItemHandler();
		public delegate void OnEditListViewItemHandler();
		public delegate void OnDeleteListViewItemHandler();
		public delegate void OnSortListViewItemHandler();

		public event OnAddListViewItemHandler OnAddListViewItem;
		public event OnEditListViewItemHandler OnEditListViewItem;
		public event OnDeleteListViewItemHandler OnDeleteListViewItem;
		public event OnSortListViewItemHandler OnSortListViewItem;

		private System.ComponentModel.IContainer components;
		private Panel panelCtrl;
		private Button buttonSortDown;
		private Button buttonSortUp;
		private Button buttonAdd;
		private Button buttonEdit;
		private Button buttonDelete;
		private ListView listViewCtrl;

		public ListView ListViewCtrl
		{
			get
			{
				return listViewCtrl;
			}
		}

		public Panel PanelCtrl
		{
			get
			{
				return panelCtrl;
			}
		}

		public Button SortUpCtrl
		{
			get
			{
				return buttonSortUp;
			}
		}

		public Button SortDownCtrl
		{
			get
			{
				return buttonSortDown;
			}
		}

		public Button AddCtrl
		{
			get
			{
				return buttonAdd;
			}
		}

		public Button EditCtrl
		{
			get
			{
				return buttonEdit;
			}
		}

		public Button DeleteCtrl
		{
			get
			{
				return buttonDelete;
			}
		}

		void ContainerListViewCtrl_Load(object sender, EventArgs e)
		{
			// Load only switches to Details view with whole-row selection. Columns are not created
			// here, so the host has to add them.
			listViewCtrl.View = View.Details;
			listViewCtrl.FullRowSelect = true;
		}

		void ListViewCtrl_DrawItem(object sender, DrawListViewItemEventArgs e)
		{

			// The system still draws the content; this handler only adjusts the back colour to
			// stripe the rows.
			e.DrawDefault = true;
			SetRowBackColor(e);
		}

		/// <summary>
		/// Under Mono setting the colour repaints the list, so it is set only when it changes.
		/// </summary>
		internal static void SetRowBackColor(DrawListViewItemEventArgs e)
		{
			// Even indices get WhiteSmoke and odd ones White, so rows 0, 1, 2 come out WhiteSmoke,
			// White, WhiteSmoke.
			Color backColor = (e.ItemIndex % 2 == 1) ? Color.White : Color.WhiteSmoke;
			if (e.Item.BackColor != backColor)
				e.Item.BackColor = backColor;
		}

		void ListViewCtrl_DrawColumnHeader(object sender, DrawListViewColumnHeaderEventArgs e)
		{
			e.DrawDefault = true;
		}	

		void ButtonSortUp_Click(object sender, EventArgs e)
		{
			// Passing false moves the row up. The sort event fires even when nothing moved, for
			// example with no selection or with the first row selected.
			SortItemUpOrDown(listViewCtrl, false);

			if (OnSortListViewItem != null)
			{
				OnSortListViewItem();
			}
		}

		void ButtonSortDown_Click(object sender, EventArgs e)
		{
			SortItemUpOrDown(listViewCtrl, true);

			if (OnSortListViewItem != null)
			{
				OnSortListViewItem();
			}
		}

		void ButtonAdd_Click(object sender, EventArgs e)
		{
			if (OnAddListViewItem != null)
			{
				OnAddListViewItem();
			}
		}

		void ButtonEdit_Click(object sender, EventArgs e)
		{
			// Edit is ignored without a selection, so the handler is only raised when at least one
			// row is selected.
			if (listViewCtrl.SelectedItems.Count == 0)
			{
				return;
			}

			if (OnEditListViewItem != null)
			{
				OnEditListViewItem();
			}
		}

		void ButtonDelete_Click(object sender, EventArgs e)
		{
			if (listViewCtrl.SelectedItems.Count == 0)
			{
				return;
			}

			// An attached handler replaces the built-in deletion completely, including the
			// confirmation prompt.
			if (OnDeleteListViewItem != null)
			{
				OnDeleteListViewItem();
			}
			else
			{
				if (MessageBox.Show("Are you sure you want to delete selected items?", FenleLia.Properties.Resources.ApplicationName,
					MessageBoxButtons.YesNo, MessageBoxIcon.Warning) == DialogResult.Yes)
				{
					foreach (ListViewItem item in listViewCtrl.SelectedItems)
					{
						listViewCtrl.Items.Remove(item);
					}

					// After removal, the first remaining row is selected so Edit and Delete still
					// have a target. The sort event then reports that the list contents changed.
					if (listViewCtrl.Items.Count > 0)
					{
						listViewCtrl.Items[0].Selected = true;
					}

					if (OnSortListViewItem != null)
					{
						OnSortListViewItem();
					}
				}
			}
		}

		/// <summary>
		/// Only SelectedItems[0] moves. For example, index 2 in a list of five moving down is
		/// removed and reinserted at index 3. Moving the last row down or the first row up leaves
		/// the order unchanged and only refocuses the list.
		/// </summary>
		void SortItemUpOrDown(ListView listViewCtrl, bool sortDown)
		{
			if (listViewCtrl.SelectedItems.Count == 0)
			{
				return;
			}

			ListViewItem item = listViewCtrl.SelectedItems[0];

			int itemIndex = item.Index;

			if (sortDown)
			{
				if (itemIndex >= listViewCtrl.Items.Count - 1)
				{
					listViewCtrl.Select();
					return;
				}

				// BeginUpdate and EndUpdate suppress repainting between the removal and the
				// reinsertion.
				listViewCtrl.BeginUpdate();
				listViewCtrl.Items.Remove(item);
				listViewCtrl.Items.Insert(itemIndex + 1, item);
				listViewCtrl.EndUpdate();
			}
			else
			{
				if (itemIndex <= 0)
				{
					listViewCtrl.Select();
					return;
				}

				listViewCtrl.BeginUpdate();
				listViewCtrl.Items.Remove(item);
				listViewCtrl.Items.Insert(itemIndex - 1, item);
				listViewCtrl.EndUpdate();
			}

			// Focus goes back to the list after a button click, keeping the moved row active for
			// repeated presses.
			listViewCtrl.Select();
		}

		void ListViewCtrl_MouseDoubleClick(object sender, MouseEventArgs e)
		{
			// A double-click acts like the Edit button and is ignored when nothing is selected.
			if (listViewCtrl.SelectedItems.Count == 0)
			{
				return;
			}

			if (OnEditListViewItem != null)
			{
				OnEditListViewItem();
			}
		}

		/// <summary> 
		/// Clean up any resources being used.
		/// </summary>
		/// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
		protected override void Dispose(bool disposing)
		{
			if (disposing && (components != null))
			{
				components.Dispose();
			}
			
			base.Dispose(disposing);
		}

		public UserControlListView()
		{
			InitializeComponent();
		}

		/// <summary>
		/// Because OwnerDraw is set, the DrawItem and DrawColumnHeader handlers are required for
		/// anything to appear. The list is added before the panel, so the bottom-docked panel
		/// claims its edge first and the Fill list takes the remaining space. Up and Down dock
		/// left, while Add, Edit and Delete dock right.
		/// </summary>
		void InitializeComponent()
		{
			panelCtrl = new Panel();
			buttonSortDown = new Button();
			buttonSortUp = new Button();
			buttonAdd = new Button();
			buttonEdit = new Button();
			buttonDelete = new Button();
			listViewCtrl = new ListView();
			panelCtrl.SuspendLayout();
			SuspendLayout();

			// panelCtrl
			panelCtrl.Controls.Add(buttonSortDown);
			panelCtrl.Controls.Add(buttonSortUp);
			panelCtrl.Controls.Add(buttonAdd);
			panelCtrl.Controls.Add(buttonEdit);
			panelCtrl.Controls.Add(buttonDelete);
			panelCtrl.Dock = DockStyle.Bottom;
			panelCtrl.Location = new Point(0, 161);
			panelCtrl.Name = "panelCtrl";
			panelCtrl.Padding = new Padding(8);
			panelCtrl.Size = new Size(600, 39);
			panelCtrl.TabIndex = 23;

			// buttonSortDown
			buttonSortDown.Dock = DockStyle.Left;
			buttonSortDown.Location = new Point(83, 8);
			buttonSortDown.Name = "buttonSortDown";
			buttonSortDown.Size = new Size(75, 23);
			buttonSortDown.TabIndex = 17;
			buttonSortDown.Text = "Down";
			buttonSortDown.UseVisualStyleBackColor = true;
			buttonSortDown.Click += new EventHandler(ButtonSortDown_Click);

			// buttonSortUp
			buttonSortUp.Dock = DockStyle.Left;
			buttonSortUp.Location = new Point(8, 8);
			buttonSortUp.Name = "buttonSortUp";
			buttonSortUp.Size = new Size(75, 23);
			buttonSortUp.TabIndex = 16;
			buttonSortUp.Text = "Up";
			buttonSortUp.UseVisualStyleBackColor = true;
			buttonSortUp.Click += new EventHandler(ButtonSortUp_Click);

			// buttonAdd
			buttonAdd.Dock = DockStyle.Right;
			buttonAdd.Location = new Point(367, 8);
			buttonAdd.Name = "buttonAdd";
			buttonAdd.Size = new Size(75, 23);
			buttonAdd.TabIndex = 13;
			buttonAdd.Text = "Add";
			buttonAdd.UseVisualStyleBackColor = true;
			buttonAdd.Click += new EventHandler(ButtonAdd_Click);

			// buttonEdit
			buttonEdit.Dock = DockStyle.Right;
			buttonEdit.Location = new Point(442, 8);
			buttonEdit.Name = "buttonEdit";
			buttonEdit.Size = new Size(75, 23);
			buttonEdit.TabIndex = 14;
			buttonEdit.Text = "Edit";
			buttonEdit.UseVisualStyleBackColor = true;
			buttonEdit.Click += new EventHandler(ButtonEdit_Click);

			// buttonDelete
			buttonDelete.Dock = DockStyle.Right;
			buttonDelete.Location = new Point(517, 8);
			buttonDelete.Name = "buttonDelete";
			buttonDelete.Size = new Size(75, 23);
			buttonDelete.TabIndex = 15;
			buttonDelete.Text = "Delete";
			buttonDelete.UseVisualStyleBackColor = true;
			buttonDelete.Click += new EventHandler(ButtonDelete_Click);

			// listViewCtrl
			listViewCtrl.Dock = DockStyle.Fill;
			listViewCtrl.HideSelection = false;
			listViewCtrl.Location = new Point(0, 0);
			listViewCtrl.Name = "listViewCtrl";
			listViewCtrl.OwnerDraw = true;
			listViewCtrl.Size = new Size(600, 161);
			listViewCtrl.TabIndex = 22;
			listViewCtrl.UseCompatibleStateImageBehavior = false;
			listViewCtrl.DrawColumnHeader += new DrawListViewColumnHeaderEventHandler(ListViewCtrl_DrawColumnHeader);
			listViewCtrl.DrawItem += new DrawListViewItemEventHandler(ListViewCtrl_DrawItem);
			listViewCtrl.MouseDoubleClick += new MouseEventHandler(ListViewCtrl_MouseDoubleClick);

			// ContainerListViewCtrl
			AutoScaleDimensions = new SizeF(6F, 13F);
			AutoScaleMode = AutoScaleMode.Font;
			Controls.Add(listViewCtrl);
			Controls.Add(panelCtrl);
			Name = "ContainerListViewCtrl";
			Size = new Size(600, 200);
			Load += new EventHandler(ContainerListViewCtrl_Load);
			panelCtrl.ResumeLayout(false);
			ResumeLayout(false);
		}
	}
}
