/*
 * Builds the wildcard editing grid for user and host wildcards, keeps the ribbon list boxes sized
 * to the ribbon, and deletes selected grid rows. Each wildcard handler first offers to save
 * pending edits. It then marks its ribbon button as current and adds the grid columns. It loads
 * rows from clsGroupAdminData with the change events detached, then attaches a group combo editor
 * filled from the group list. The form fields strCurrentItem, objclsGroupAdminData, comboEditor
 * and templateComboBox are replaced on every load, so the latest handler to run owns them. Layout
 * handlers keep the ribbon at least 202 pixels high and derive list box heights from it.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using Xceed.Grid;
using Xceed.UI;


namespace Group_Administrator
{
    public partial class frmGroupAdmin : DevComponents.DotNetBar.Office2007RibbonForm
    {
        /// <summary>
        /// Loads user wildcards into gridGroupAdmin with editable Wildcard and Item Group columns,
        /// and a fixed Item Type that shows "User" through NullText because no row value is ever
        /// written to it.
        /// </summary>
        private void btnWildCardUser_Click(object sender, EventArgs e)
        {
            try
            {
                // The save prompt is skipped when e is null, when the sender's text is "Read from
                // Options File", or when the sender is a ButtonX captioned "Delete". Every other
                // caller, including a ButtonX with any other caption, gets DoYouWantToSave first.
                if (e != null && sender.ToString() != "Read from Options File")
                {
                    if (sender.ToString() != "DevComponents.DotNetBar.ButtonX" | (sender.ToString() == "DevComponents.DotNetBar.ButtonX" && ((DevComponents.DotNetBar.ButtonX)sender).Text != "Delete"))
                    {
                        // Do You Want To Save
                        DoYouWantToSave(sender, e);
                    }
                }

                // This block has an empty catch. A sender that is not a ButtonItem, such as a
                // ButtonX, throws on the cast, so the button bookkeeping is skipped but the grid
                // is still built.
                try
                {            
                    // Change the Cursor to an hour glass
                    Cursor.Current = Cursors.WaitCursor;

                    // Capture the Current Action
                    DevComponents.DotNetBar.ButtonItem btnItem = (DevComponents.DotNetBar.ButtonItem)sender;

                    // Set the Current Item
                    strCurrentItem = btnItem.Text;

                    // Uncheck All Buttons
                    UncheckAllButtons();

                    // Set the current Button to Checked
                    btnItem.Checked = true;
                }
                catch
                {
                }

                // Unhide the Grid and the Save Button
                GridVisible();                
                
                // Width 412 is used for each visible column. GridSizeCall and
                // gridGroupAdmin_Resize run at the end and may change it.
                Xceed.Grid.Column colItemType = new Xceed.Grid.Column("Item Type", typeof(string));
                colItemType.Width = 412;
                colItemType.NullText = "User";
                gridGroupAdmin.Columns.Add(colItemType);

                // Columns are added in this order, so Columns[1] and Cells[1] refer to Wildcard
                // even after the VisibleIndex values below reorder the display.
                Xceed.Grid.Column colWildcard = new Xceed.Grid.Column("Wildcard", typeof(string));
                colWildcard.Width = 412;
                gridGroupAdmin.Columns.Add(colWildcard);

                // Grid Column to hold the Wildcard for Updates
                Xceed.Grid.Column colWildcardHidden = new Xceed.Grid.Column("Wildcard Hidden", typeof(string));
                // The hidden copy is filled with the same value as Wildcard at load time, so the
                // value as first read stays available after the visible cell is edited.
                colWildcardHidden.Width = 1;
                gridGroupAdmin.Columns.Add(colWildcardHidden);

                // Editable once the combo editor below is attached. It is set read-only again when
                // no groups exist.
                Xceed.Grid.Column colItemGroup = new Xceed.Grid.Column("Item Group", typeof(string));
                colItemGroup.Width = 412;
                gridGroupAdmin.Columns.Add(colItemGroup);

                // Grid Column to hold the Group for Updates
                Xceed.Grid.Column colItemGroupHidden = new Xceed.Grid.Column("Item Group Hidden", typeof(string));
                // Holds the group as loaded, paired with Item Group the same way Wildcard Hidden
                // pairs with Wildcard.
                colItemGroupHidden.Width = 1;
                gridGroupAdmin.Columns.Add(colItemGroupHidden);

                // Order the Columns
                gridGroupAdmin.Columns["Item Type"].VisibleIndex = 0;
                // The hidden columns are placed after the three visible ones so the visible order
                // is Item Type, Wildcard, Item Group.
                gridGroupAdmin.Columns["Wildcard"].VisibleIndex = 1;
                gridGroupAdmin.Columns["Item Group"].VisibleIndex = 2;
                gridGroupAdmin.Columns["Item Group Hidden"].VisibleIndex = 3;
                gridGroupAdmin.Columns["Wildcard Hidden"].VisibleIndex = 4;

                // Readonly Columns
                gridGroupAdmin.Columns["Item Type"].ReadOnly = true;
                // Wildcard has no editor set here, so any text can be typed. Only Item Group is
                // limited to a list.
                gridGroupAdmin.Columns["Wildcard"].ReadOnly = false;
                gridGroupAdmin.Columns["Item Group"].ReadOnly = false;
                gridGroupAdmin.Columns["Item Group Hidden"].ReadOnly = true;
                gridGroupAdmin.Columns["Item Group Hidden"].Visible = false;
                gridGroupAdmin.Columns["Wildcard Hidden"].Visible = false;

                // Set the Class
                objclsGroupAdminData = new clsGroupAdminData();

                // Set the Dataset
                DataSet ds = objclsGroupAdminData.GetWildcardList("User");

                // Load the Data in the Grid
                if (ds.Tables[0].Rows.Count > 0)
                {
                    // Update Event Handler
                    gridGroupAdmin.InitializingNewDataRow -= new Xceed.Grid.InitializingNewDataRowEventHandler(gridGroupAdmin_InitializingNewDataRow);

                    // Event Handler to find the Rows Changing
                    dataRowTemplate1.CellValueChanged -= new EventHandler(dataRowTemplate1_CellValueChanged);

                    // Both handlers were detached just above, so these programmatic cell writes do
                    // not fire InitializingNewDataRow or CellValueChanged as if the user had
                    // edited. An empty result leaves the handlers as they were.
                    for (int i = 0; i < ds.Tables[0].Rows.Count; i++)
                    {
                        // BeginInit and EndInit wrap each single row rather than the whole loop.
                        gridGroupAdmin.BeginInit();
                        gridGroupAdmin.DataRows.AddNew();
                        // Row i is read back by position, which assumes the grid holds no data
                        // rows before the loop. For example, with 3 source rows the grid ends with
                        // rows 0 to 2 matching ds rows 0 to 2.
                        gridGroupAdmin.DataRows[i].BeginEdit();
                        // ToString turns a DBNull field into an empty string, so a null Wildcard
                        // appears as a blank cell rather than null.
                        gridGroupAdmin.DataRows[i].Cells["Wildcard"].Value = ds.Tables[0].Rows[i]["Wildcard"].ToString();
                        gridGroupAdmin.DataRows[i].Cells["Wildcard Hidden"].Value = ds.Tables[0].Rows[i]["Wildcard"].ToString();
                        gridGroupAdmin.DataRows[i].Cells["Item Group"].Value = ds.Tables[0].Rows[i]["ItemGroup"].ToString();
                        gridGroupAdmin.DataRows[i].Cells["Item Group Hidden"].Value = ds.Tables[0].Rows[i]["ItemGroup"].ToString();
                        gridGroupAdmin.DataRows[i].EndEdit();
                        gridGroupAdmin.EndInit();
                    }

                    // Enter Edit Mode
                    gridGroupAdmin.CurrentCell = gridGroupAdmin.DataRows[gridGroupAdmin.DataRows.Count - 1].Cells[1];
                    // Cells[1] is the Wildcard cell of the last loaded row. It is editable, so the
                    // grid opens with the caret in that cell.
                    if (gridGroupAdmin.CurrentCell.IsReadOnlyAmbient == false)
                    {
                        gridGroupAdmin.CurrentCell.EnterEdit();
                    }

                    // Update Event Handler
                    gridGroupAdmin.InitializingNewDataRow += new Xceed.Grid.InitializingNewDataRowEventHandler(gridGroupAdmin_InitializingNewDataRow);

                    // Both handlers are reattached only inside this branch, after all rows are in
                    // place, so later user edits are tracked again.
                    dataRowTemplate1.CellValueChanged += new EventHandler(dataRowTemplate1_CellValueChanged);
                }

          
                // Set the Class
                objclsGroupAdminData = new clsGroupAdminData();

                // Set the Group DataSet
                ds = objclsGroupAdminData.GetUserGroupList();

                // Setup first Combo Box for Grid
                comboEditor = new Xceed.Grid.Editors.ComboBoxEditor();
                // Fresh editor objects are created on every load. When the group list is empty
                // they stay unused.
                templateComboBox = new Xceed.Editors.WinComboBox();

                // With no groups there is nothing to choose, so the column is made read-only
                // instead of getting an empty list.
                if (ds.Tables[0].Rows.Count > 0)
                {
                    // "None" is always the first choice, ahead of every GroupName value.
                    templateComboBox.Items.Add(new object[] { "None" });  
                    foreach (System.Data.DataRow foundRow in ds.Tables[0].Rows)
                    {
                        templateComboBox.Items.Add(new object[] { foundRow["GroupName"].ToString() });
                    }
                    // Free text is disabled, so a group cell can only hold "None" or a listed
                    // group name.
                    templateComboBox.AllowFreeText = false;
                    comboEditor = new Xceed.Grid.Editors.ComboBoxEditor(templateComboBox);
                    colItemGroup.CellEditorManager = comboEditor;
                }
                else
                {
                    // Readonly Columns
                    gridGroupAdmin.Columns["Item Group"].ReadOnly = true;
                }

                // Set the Grid Size
                GridSizeCall();
                // The resize handler is called directly so that column widths are set before the
                // drop-down width is read from them.
                gridGroupAdmin_Resize(sender, e);

                // The drop-down list is as wide as the Wildcard column (Columns[1]), and 98 pixels
                // high.
                templateComboBox.DropDownSize = new Size(gridGroupAdmin.Columns[1].Width, 98);
                // Change the Cursor Back
                Cursor.Current = Cursors.Default;
            }
            catch (Exception ex)
            {
                // Any failure in the load ends up here, shown as an information message box. The
                // grid may then be left partly built.
                string message = String.Empty;

                // Only this exact exception text is reworded into a missing-table message. Every
                // other message is shown unchanged.
                if (ex.Message == "Invalid object name 'tblWildcard'.")
                {
                    message = "'tblWildcard'- Table not found in Data base.";
                }
                else
                {
                    message = ex.Message;
                }

                DevComponents.DotNetBar.MessageBoxEx.Show(this, message, "FENROTOR Group Admin", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
            }
        }

        /// <summary>
        /// Host variant of the user wildcard loader. Item Type is editable through a fixed
        /// three-choice combo and gets its own hidden copy, and groups come from the host group
        /// list.
        /// </summary>
        private void btnWildCardHost_Click(object sender, EventArgs e)
        {
            try
            {
                // Same save-prompt rule as the user handler: no prompt for a null e, "Read from
                // Options File", or a ButtonX captioned "Delete".
                if (e != null && sender.ToString() != "Read from Options File")
                {
                    if (sender.ToString() != "DevComponents.DotNetBar.ButtonX" | (sender.ToString() == "DevComponents.DotNetBar.ButtonX" && ((DevComponents.DotNetBar.ButtonX)sender).Text != "Delete"))
                    {
                        // Do You Want To Save
                        DoYouWantToSave(sender, e);
                    }
                }

                // The empty catch lets a non-ButtonItem sender skip the button bookkeeping without
                // stopping the grid build.
                try
                {
                    // Change the Cursor to an hour glass
                    Cursor.Current = Cursors.WaitCursor;

                    // Capture the Current Action
                    DevComponents.DotNetBar.ButtonItem btnItem = (DevComponents.DotNetBar.ButtonItem)sender;

                    // Set the Current Item
                    strCurrentItem = btnItem.Text;

                    // Uncheck All Buttons
                    UncheckAllButtons();

                    // Set the current Button to Checked
                    btnItem.Checked = true;
                }
                catch
                {
                }

                // Unhide the Grid and the Save Button
                GridVisible();

                // Item Type is added first, so Columns[0] is Item Type and Columns[1] is Wildcard.
                Xceed.Grid.Column colItemType = new Xceed.Grid.Column("Item Type", typeof(string));
                colItemType.Width = 412;
                gridGroupAdmin.Columns.Add(colItemType);
                // AllowFreeText is false, so Item Type can only be Host, HostIPv4 or HostIPv6. A
                // null cell displays as "Host" through NullText.
                templateComboBoxItemType = new Xceed.Editors.WinComboBox();
                templateComboBoxItemType.Items.Add(new object[] { "Host" });
                templateComboBoxItemType.Items.Add(new object[] { "HostIPv4" });
                templateComboBoxItemType.Items.Add(new object[] { "HostIPv6" });
                templateComboBoxItemType.AllowFreeText = false;
                comboEditorItemType = new Xceed.Grid.Editors.ComboBoxEditor(templateComboBoxItemType);
                colItemType.CellEditorManager = comboEditorItemType;                
                colItemType.NullText = "Host";

                // Wildcard is the second column added, so Cells[1] below addresses it.
                Xceed.Grid.Column colWildcard = new Xceed.Grid.Column("Wildcard", typeof(string));
                colWildcard.Width = 412;
                gridGroupAdmin.Columns.Add(colWildcard);

                // Grid Column to hold the Item Type for Updates
                Xceed.Grid.Column colItemTypeHidden = new Xceed.Grid.Column("Item Type Hidden", typeof(string));
                // Holds the item type as loaded so that a changed type still has its original
                // value alongside.
                colItemTypeHidden.Width = 1;
                gridGroupAdmin.Columns.Add(colItemTypeHidden);

                // Grid Column to hold the Wildcard for Updates
                Xceed.Grid.Column colWildcardHidden = new Xceed.Grid.Column("Wildcard Hidden", typeof(string));
                // Copy of the loaded wildcard, kept next to the editable Wildcard cell.
                colWildcardHidden.Width = 1;
                gridGroupAdmin.Columns.Add(colWildcardHidden);

                // Gets the host group combo editor below, or is set read-only when no host groups
                // exist.
                Xceed.Grid.Column colItemGroup = new Xceed.Grid.Column("Item Group", typeof(string));
                colItemGroup.Width = 412;
                gridGroupAdmin.Columns.Add(colItemGroup);

                // Grid Column to hold the Group for Updates
                Xceed.Grid.Column colItemGroupHidden = new Xceed.Grid.Column("Item Group Hidden", typeof(string));
                // Copy of the loaded host group.
                colItemGroupHidden.Width = 1;
                gridGroupAdmin.Columns.Add(colItemGroupHidden);

                // Order the Columns
                gridGroupAdmin.Columns["Item Type"].VisibleIndex = 0;
                // The three hidden columns follow the visible ones. Which hidden column comes
                // first has no visible effect.
                gridGroupAdmin.Columns["Wildcard"].VisibleIndex = 1;
                gridGroupAdmin.Columns["Item Group"].VisibleIndex = 2;
                gridGroupAdmin.Columns["Item Type Hidden"].VisibleIndex = 3;
                gridGroupAdmin.Columns["Item Group Hidden"].VisibleIndex = 4;
                gridGroupAdmin.Columns["Wildcard Hidden"].VisibleIndex = 5;
                
                // Readonly Columns
                gridGroupAdmin.Columns["Item Type"].ReadOnly = false;
                // Unlike the user grid, Item Type is writable here because a host wildcard can be
                // one of three types.
                gridGroupAdmin.Columns["Wildcard"].ReadOnly = false;
                gridGroupAdmin.Columns["Item Group"].ReadOnly = false;
                gridGroupAdmin.Columns["Item Type Hidden"].ReadOnly = true;
                gridGroupAdmin.Columns["Item Group Hidden"].ReadOnly = true;
                gridGroupAdmin.Columns["Item Group Hidden"].Visible = false;
                gridGroupAdmin.Columns["Item Type Hidden"].Visible = false;
                gridGroupAdmin.Columns["Wildcard Hidden"].Visible = false;

                // Set the Class
                objclsGroupAdminData = new clsGroupAdminData();

                // Set the Dataset
                DataSet ds = objclsGroupAdminData.GetWildcardList("Host");
                
                // Load the Data in the Grid
                if (ds.Tables[0].Rows.Count > 0)
                {
                    // Update Event Handler
                    gridGroupAdmin.InitializingNewDataRow -= new Xceed.Grid.InitializingNewDataRowEventHandler(gridGroupAdmin_InitializingNewDataRow);

                    // Event Handler to find the Rows Changing
                    dataRowTemplate1.CellValueChanged -= new EventHandler(dataRowTemplate1_CellValueChanged);

                    // Same load pattern as the user grid, with the change handlers detached. This
                    // variant also fills Item Type and its hidden copy from the ItemType field.
                    for (int i = 0; i < ds.Tables[0].Rows.Count; i++)
                    {
                        // Each row gets its own BeginInit and EndInit pair.
                        gridGroupAdmin.BeginInit();
                        gridGroupAdmin.DataRows.AddNew();
                        // Indexing by i depends on the grid holding no data rows before this loop.
                        gridGroupAdmin.DataRows[i].BeginEdit();
                        // A stored type outside the three combo choices is still written as-is,
                        // because these assignments do not go through the editor.
                        gridGroupAdmin.DataRows[i].Cells["Item Type"].Value = ds.Tables[0].Rows[i]["ItemType"].ToString();
                        gridGroupAdmin.DataRows[i].Cells["Item Type Hidden"].Value = ds.Tables[0].Rows[i]["ItemType"].ToString();
                        gridGroupAdmin.DataRows[i].Cells["Wildcard"].Value = ds.Tables[0].Rows[i]["Wildcard"].ToString();
                        // Wildcard and its hidden copy start out equal, and only the visible one
                        // can be edited.
                        gridGroupAdmin.DataRows[i].Cells["Wildcard Hidden"].Value = ds.Tables[0].Rows[i]["Wildcard"].ToString();
                        // Item Group and its hidden copy start out equal, and only the visible one
                        // can be edited.
                        gridGroupAdmin.DataRows[i].Cells["Item Group"].Value = ds.Tables[0].Rows[i]["ItemGroup"].ToString();
                        gridGroupAdmin.DataRows[i].Cells["Item Group Hidden"].Value = ds.Tables[0].Rows[i]["ItemGroup"].ToString();
                        // EndEdit commits the row before EndInit closes the init block.
                        gridGroupAdmin.DataRows[i].EndEdit();
                        // This pair repeats for every source row, so N rows produce N init blocks.
                        gridGroupAdmin.EndInit();
                    }

                    // Enter Edit Mode
                    gridGroupAdmin.CurrentCell = gridGroupAdmin.DataRows[gridGroupAdmin.DataRows.Count - 1].Cells[1];
                    // The Wildcard cell of the last loaded row is editable, so edit mode starts
                    // there.
                    if (gridGroupAdmin.CurrentCell.IsReadOnlyAmbient == false)
                    {
                        // Editing opens in the last row, next to where a new row would be added.
                        gridGroupAdmin.CurrentCell.EnterEdit();
                    }

                    // Update Event Handler
                    gridGroupAdmin.InitializingNewDataRow += new Xceed.Grid.InitializingNewDataRowEventHandler(gridGroupAdmin_InitializingNewDataRow);

                    // Change tracking resumes only after all loaded rows are in place.
                    dataRowTemplate1.CellValueChanged += new EventHandler(dataRowTemplate1_CellValueChanged);
                }
             
                // Set the Class
                objclsGroupAdminData = new clsGroupAdminData();

                // Set the Group DataSet
                ds = objclsGroupAdminData.GetHostGroupList();
                
                // Setup first Combo Box for Grid
                comboEditor = new Xceed.Grid.Editors.ComboBoxEditor();
                // The host group combo replaces the form's templateComboBox, so it now belongs to
                // this grid.
                templateComboBox = new Xceed.Editors.WinComboBox();

                // An empty host group list makes Item Group read-only.
                if (ds.Tables[0].Rows.Count > 0)
                {
                    // "None" is listed first, followed by each HostGroupName value.
                    templateComboBox.Items.Add(new object[] { "None" });  
                    foreach (System.Data.DataRow foundRow in ds.Tables[0].Rows)
                    {
                        // Uses HostGroupName, not the GroupName field the user variant reads.
                        templateComboBox.Items.Add(new object[] { foundRow["HostGroupName"].ToString() });
                    }
                    // Free text is disabled, so only the listed names can be chosen.
                    templateComboBox.AllowFreeText = false;
                    // The editor wraps the filled template and is assigned to the Item Group
                    // column only.
                    comboEditor = new Xceed.Grid.Editors.ComboBoxEditor(templateComboBox);
                    // Without this assignment, Item Group would accept free text.
                    colItemGroup.CellEditorManager = comboEditor;
                }
                else
                {
                    // Readonly Columns
                    gridGroupAdmin.Columns["Item Group"].ReadOnly = true;
                }

                // Set the Grid Size
                GridSizeCall();
                // Resizing before the lines below lets both drop-downs take the final column
                // widths.
                gridGroupAdmin_Resize(sender, e);

                // The Item Type list matches Columns[0] (Item Type) and the group list matches
                // Columns[1] (Wildcard), both 98 pixels high.
                templateComboBoxItemType.DropDownSize = new Size(gridGroupAdmin.Columns[0].Width, 98);
                // The group list width follows Columns[1], the Wildcard column.
                templateComboBox.DropDownSize = new Size(gridGroupAdmin.Columns[1].Width, 98);

                // Change the Cursor Back
                Cursor.Current = Cursors.Default;
            }
            catch (Exception ex)
            {
                // Error reporting here is identical to the user handler.
                string message = String.Empty;

                // Only this exact table error is reworded. Any other exception message is shown as
                // it is.
                if (ex.Message == "Invalid object name 'tblWildcard'.")
                {
                    // Replaces the raw error with a message naming the missing table.
                    message = "'tblWildcard'- Table not found in Data base.";
                }
                else
                {
                    // Every other exception is shown with its own message.
                    message = ex.Message;
                }

                // Errors are shown in a message box rather than rethrown.
                DevComponents.DotNetBar.MessageBoxEx.Show(this, message, "FENROTOR Group Admin", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
            }
        }

        /// <summary>
        /// Runs the wildcard processing in the GroupAdminWildCard_DLL library on the UI thread,
        /// with a wait cursor while it runs.
        /// </summary>
        private void btnWildcard_Click(object sender, EventArgs e)
        {
            try
            {
                // Change the Cursor to an hour glass
                Cursor.Current = Cursors.WaitCursor;                

                // Wildcard Process
                GroupAdminWildCard_DLL.GroupAdminWildCard objGroupAdminWildCard = new GroupAdminWildCard_DLL.GroupAdminWildCard();
                // Runs synchronously, so the form does not respond until the call returns or
                // throws.
                objGroupAdminWildCard.GroupAdminWildcardProcess();

                // Change the Cursor Back
                Cursor.Current = Cursors.Default;
            }
            catch (Exception ex)
            {
                // A failure shows its message in a box instead of closing the form.
                DevComponents.DotNetBar.MessageBoxEx.Show(this, ex.Message, "FENROTOR Group Admin", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
            }
        }

        /// <summary>
        /// Gives the save prompt a chance to run before the form closes.
        /// </summary>
        private void frmGroupAdmin_FormClosing(object sender, FormClosingEventArgs e)
        {
            // Do You Want To Save
            DoYouWantToSave(sender, e);
        }

        /// <summary>
        /// Switching ribbon tabs clears every checked button, so no wildcard or list item stays
        /// marked as current.
        /// </summary>
        private void tabFeatureAndGroup_Click(object sender, EventArgs e)
        {
            UncheckAllButtons();
        }

        /// <summary>
        /// Same as the other tab handlers.
        /// </summary>
        private void tabServerAndGroupList_Click(object sender, EventArgs e)
        {
            UncheckAllButtons();
        }

        /// <summary>
        /// Same as the other tab handlers.
        /// </summary>
        private void tabUserAndGroupList_Click(object sender, EventArgs e)
        {
            UncheckAllButtons();
        }

        /// <summary>
        /// Same as the other tab handlers.
        /// </summary>
        private void tabHostAndGroupList_Click(object sender, EventArgs e)
        {
            UncheckAllButtons();
        }

        /// <summary>
        /// Each list box is set to the ribbon height minus 106. For example, a 201-pixel ribbon
        /// gives 95 and a 301-pixel ribbon gives 195. Heights below 201 leave the boxes unchanged.
        /// </summary>
        private void ribbonControl1_SizeChanged(object sender, EventArgs e)
        {
            // The threshold is at or below the 202-pixel minimum enforced on splitter moves, so
            // any height the splitter allows resizes the boxes.
            if (ribbonControl1.Height >= 201)
            {
                // All eight list boxes get the same height.
                lBoxFeatureName.Height = ribbonControl1.Height - 201 + 95;
                lBoxFeatureGroup.Height = ribbonControl1.Height - 201 + 95;
                lBoxServerName.Height = ribbonControl1.Height - 201 + 95;
                lBoxServerGroup.Height = ribbonControl1.Height - 201 + 95;
                lBoxUserName.Height = ribbonControl1.Height - 201 + 95;
                lBoxUserGroup.Height = ribbonControl1.Height - 201 + 95;
                lBoxHostName.Height = ribbonControl1.Height - 201 + 95;
                lBoxHostGroup.Height = ribbonControl1.Height - 201 + 95;
            }
        }

        private void expandableSplitter1_SplitterMoved(object sender, SplitterEventArgs e)
        {
            // Dragging the splitter can never leave the ribbon shorter than 202 pixels.
            if (ribbonControl1.Height < 202)
            {
                // Setting Height here raises SizeChanged, which resizes the list boxes in turn.
                ribbonControl1.Height = 202;
            }
        }

        /// <summary>
        /// Shrinks the ribbon so the ribbon, panelAdministrator and a 100-pixel margin all fit in
        /// the form.
        /// </summary>
        private void frmGroupAdmin_Resize(object sender, EventArgs e)
        {
            try
            {
                // Example: a form of 600 with a panel of 200 and a ribbon of 350 gives 600 < 650,
                // so the ribbon becomes 300. Form.ActiveForm is null when the application is not
                // active, and the exception from that is swallowed.
                if (Form.ActiveForm.Height < ribbonControl1.Height + panelAdministrator.Height + 100)
                {
                    // The new height can fall below 202, because this path does not enforce the
                    // splitter's minimum.
                    ribbonControl1.Height = Form.ActiveForm.Height - (panelAdministrator.Height + 100);
                }
            }
            catch (Exception) { }
}

        /// <summary>
        /// Removes every selected row from gridGroupAdmin.
        /// </summary>
        private void DeleteGridRows()
        {
            // The list is taken once, and each removal is expected to shrink it.
            Xceed.Grid.Collections.SelectedRowList selectedRows = gridGroupAdmin.SelectedRows;
            if (selectedRows != null)
            {
                // The index advances only past rows it leaves in place. After a removal the same
                // index is checked again, since the next selected row takes that position.
                for (int index = 0; index < selectedRows.Count;)
                {
                    // A row still in the list but no longer selected is stepped over, which also
                    // keeps the loop from spinning on it.
                    if (selectedRows[index].IsSelected)
                        selectedRows[index].Remove();
                    else
                        index++;
                }
            }
        }        

        /// <summary>
        /// Standard designer disposal: the components container is disposed only for an explicit
        /// Dispose call, before the base form releases its own resources.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            // components is null when no designer-owned components were created.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            // The base call always runs, whether disposing is true or false.
            base.Dispose(disposing);
        }
    }
}
