/*
 * Builds the grid views for four lists: server-to-group links (editable, filtered or not), a
 * read-only copy of that link list, users, and user groups. The view builders share one pattern.
 * They may ask whether to save, mark the ribbon button as checked, and add typed columns,
 * including a hidden read-only copy of the key column. They then apply the common style, fill rows
 * from a clsGroupAdminData query with the grid's new-row and cell-changed handlers detached, move
 * the current cell to the last row, reattach the handlers and size the grid. State is shared
 * through form fields such as strCurrentItem, the combo editor fields and bFilteredButton.
 */
using System;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using Xceed.Grid;
using Xceed.Grid.Editors;
using Xceed.Editors;
using DevComponents.DotNetBar;
using System.IO;

namespace Group_Administrator
{
    public partial class frmGroupAdmin : DevComponents.DotNetBar.Office2007RibbonForm
    {

        /// <summary>
        /// Builds the editable server-to-group link view, with drop-down editors for both visible
        /// columns. bFiltered chooses between GetServerGroupJunctionListFiltered and
        /// GetServerGroupJunctionList. A null e means the call came from code rather than an event,
        /// and then no save prompt is shown.
        /// </summary>
        private void ServerAndGroupCommon(object sender, EventArgs e, Boolean bFiltered)
        {
            try
            {
                // DoYouWantToSave runs only when e is non-null, sender's ToString is not "Read
                // from Options File", and sender is not a ButtonX whose Text is "Delete". For a
                // ButtonX labelled "Delete", both operands of the non-short-circuit | are false,
                // so no prompt appears. The cast to ButtonX inside the && is reached only when
                // ToString equals the ButtonX type name.
                if (e != null)
                {
                    if (sender.ToString() != "Read from Options File" )
                    {
                        if ((sender.ToString() != "DevComponents.DotNetBar.ButtonX") |
                            (sender.ToString() == "DevComponents.DotNetBar.ButtonX" &&
                            (sender as ButtonX).Text != "Delete"))
                            DoYouWantToSave(sender, e);
                   }
                }
                // The wait cursor is put back to Default only at the end of this try block.
                Cursor.Current = Cursors.WaitCursor;
                // This inner try lets the view load even when sender is not a ButtonItem or has no
                // Tag. The cast or the ToString then throws, the empty catch swallows it, and
                // strCurrentItem and the checked state of the buttons stay as they were.
                try
                {
                    // This view takes strCurrentItem from the button's Tag, while the user views
                    // take it from Text.
                    strCurrentItem = ((ButtonItem)sender).Tag.ToString();
                    UncheckAllButtons();
                    ((DevComponents.DotNetBar.ButtonItem)sender).Checked = true;
                }
                catch { }
                GridVisible();
                // The delete button is both disabled and hidden for this view.
                btnDelete.Enabled = false;
                btnDelete.Visible = false;
                gridGroupAdmin.FooterRows.Clear();
                // All three columns are 618 wide. The hidden one receives the same group name as
                // the visible group column when rows are loaded, so the loaded value stays beside
                // the editable one.
                Column colServerName = new Column("Server Name", typeof(string));
                colServerName.Width = 618;
                gridGroupAdmin.Columns.Add(colServerName);
                Column colServerGroup = new Column("Server Group Name", typeof(string));
                colServerGroup.Width = 618;
                gridGroupAdmin.Columns.Add(colServerGroup);
                Column colServerGroupHidden = new Column("Server Group Name Hidden", typeof(string));
                colServerGroupHidden.Width = 618;
                gridGroupAdmin.Columns.Add(colServerGroupHidden);

                // Visible order is Server Name, then Server Group Name, then the hidden column
                // last.
                gridGroupAdmin.Columns["Server Name"].VisibleIndex = 0;
                gridGroupAdmin.Columns["Server Group Name"].VisibleIndex = 1;
                gridGroupAdmin.Columns["Server Group Name Hidden"].VisibleIndex = 2;

                // Only the two visible columns are editable. The hidden copy is read-only and not
                // shown.
                gridGroupAdmin.Columns["Server Name"].ReadOnly = false;
                gridGroupAdmin.Columns["Server Group Name"].ReadOnly = false;
                gridGroupAdmin.Columns["Server Group Name Hidden"].ReadOnly = true;
                gridGroupAdmin.Columns["Server Group Name Hidden"].Visible = false;

                // Styling is applied after the columns are added and configured.
                GroupAdminGridStyle();

                // A new data object is created for each load.
                objclsGroupAdminData = new clsGroupAdminData();
                DataSet objDataSet;

                if (bFiltered)
                {
                    objDataSet = objclsGroupAdminData.GetServerGroupJunctionListFiltered();
                }
                else
                {
                    objDataSet = objclsGroupAdminData.GetServerGroupJunctionList();
                }

                // Rows and the starting current cell are set only when the query returned at least
                // one row. With an empty result the grid keeps just the columns.
                if (objDataSet.Tables[0].Rows.Count > 0)
                {
                    // Both handlers are detached before rows are added in code and are reattached
                    // after the loop, so they are not attached while rows are being filled.
                    gridGroupAdmin.InitializingNewDataRow -= new InitializingNewDataRowEventHandler(gridGroupAdmin_InitializingNewDataRow);
                    dataRowTemplate1.CellValueChanged -= new EventHandler(dataRowTemplate1_CellValueChanged);
                    for (int i = 0; i < objDataSet.Tables[0].Rows.Count; i++)
                    {
                        // Each appended row is filled between BeginInit/EndInit and
                        // BeginEdit/EndEdit pairs.
                        gridGroupAdmin.BeginInit();
                        // AddNew appends, and the row is then reached by i. That only
                        // lines up if DataRows is empty when the loop starts.
                        gridGroupAdmin.DataRows.AddNew();
                        gridGroupAdmin.DataRows[i].BeginEdit();
                        // Each value goes through ToString, so a DBNull field becomes an empty
                        // string in the cell.
                        gridGroupAdmin.DataRows[i].Cells["Server Name"].Value = objDataSet.Tables[0].Rows[i]["ServerName"].ToString();
                        gridGroupAdmin.DataRows[i].Cells["Server Group Name"].Value = objDataSet.Tables[0].Rows[i]["ServerGroupName"].ToString();
                        gridGroupAdmin.DataRows[i].Cells["Server Group Name Hidden"].Value = objDataSet.Tables[0].Rows[i]["ServerGroupName"].ToString();
                        gridGroupAdmin.DataRows[i].EndEdit();
                        gridGroupAdmin.EndInit();
                    }
                    // Starts on the last row. With 5 loaded rows that is DataRows[4]. Cells[1] is
                    // the second cell, which by the order the columns were added is Server Group
                    // Name.
                    gridGroupAdmin.CurrentCell = gridGroupAdmin.DataRows[gridGroupAdmin.DataRows.Count - 1].Cells[1];
                    // EnterEdit is called only when the cell is not read-only through its own or
                    // an inherited setting.
                    if (!gridGroupAdmin.CurrentCell.IsReadOnlyAmbient)
                    {
                        gridGroupAdmin.CurrentCell.EnterEdit();
                    }
                    gridGroupAdmin.InitializingNewDataRow += new InitializingNewDataRowEventHandler(gridGroupAdmin_InitializingNewDataRow);
                    dataRowTemplate1.CellValueChanged += new EventHandler(dataRowTemplate1_CellValueChanged);
                }

                // The server editor fields are replaced on every load. They keep these empty
                // instances when no junction rows exist.
                comboEditor2 = new ComboBoxEditor();
                templateComboBox2 = new WinComboBox();
                if (objDataSet.Tables[0].Rows.Count > 0)
                {
                    foreach (System.Data.DataRow dtRow in objDataSet.Tables[0].Rows)
                    {
                        // Adds one item per junction row, so a server linked to two groups is
                        // listed twice.
                        templateComboBox2.Items.Add(new object[] { dtRow["ServerName"].ToString() });
                    }
                    // With free text off, the Server Name column only accepts values from the
                    // list.
                    templateComboBox2.AllowFreeText = false;
                    comboEditor2 = new ComboBoxEditor(templateComboBox2);
                    colServerName.CellEditorManager = comboEditor2;
                }
                else
                {
                    // With no link rows there is no server list, so the Server Name column is made
                    // read-only instead.
                    gridGroupAdmin.Columns["Server Name"].ReadOnly = true;
                }

                // A second query loads the group list for the group column's editor.
                objclsGroupAdminData = new clsGroupAdminData();
                objDataSet = objclsGroupAdminData.GetServerGroupList();
                comboEditor = new ComboBoxEditor();
                templateComboBox = new WinComboBox();
                if (objDataSet.Tables[0].Rows.Count > 0)
                {
                    // "None" is always the first choice, followed by each group name in query
                    // order.
                    templateComboBox.Items.Add(new object[] { "None" });
                    foreach (System.Data.DataRow dtRow in objDataSet.Tables[0].Rows)
                    {
                        templateComboBox.Items.Add(new object[] { dtRow["ServerGroupName"].ToString() });
                    }
                    templateComboBox.AllowFreeText = false;
                    comboEditor = new ComboBoxEditor(templateComboBox);
                    colServerGroup.CellEditorManager = comboEditor;
                }
                else
                {
                    // With no groups returned, the group column is made read-only.
                    gridGroupAdmin.Columns["Server Group Name"].ReadOnly = true;
                }
                // Sizing runs before the drop-down sizes are set, so the column widths read below
                // are the sized ones.
                GridSizeCall();
                gridGroupAdmin_Resize(sender, e);

                // Each drop-down is as wide as its column, which is column 0 for servers and
                // column 1 for groups, and 98 pixels tall.
                templateComboBox2.DropDownSize = new Size(gridGroupAdmin.Columns[0].Width, 98);
                templateComboBox.DropDownSize = new Size(gridGroupAdmin.Columns[1].Width, 98);
                Cursor.Current = Cursors.Default;
            }
            catch (Exception ex)
            {
                // Any exception from the loading steps is shown as a message box with its message,
                // and the method then returns.
                DevComponents.DotNetBar.MessageBoxEx.Show(this, ex.Message, "FENROTOR Group Admin",
                      MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
            }
        }

        /// <summary>
        /// Builds a read-only version of the server-to-group link view from the unfiltered junction
        /// list. It has no save prompt, no button-checked handling, no combo editors and no
        /// delete-button changes. strCurrentItem comes from the Name of the selected ribbon tab.
        /// </summary>
        private void ServerAndServerGroupList()
        {
            try
            {
                Cursor.Current = Cursors.WaitCursor;
                strCurrentItem = ribbonControl1.SelectedRibbonTabItem.Name;
                GridVisible();
                Column colServerName = new Column("Server Name", typeof(string));
                colServerName.Width = 618;
                gridGroupAdmin.Columns.Add(colServerName);
                Column colServerGroup = new Column("Server Group Name", typeof(string));
                colServerGroup.Width = 618;
                gridGroupAdmin.Columns.Add(colServerGroup);
                Column colServerGroupHidden = new Column("Server Group Name Hidden", typeof(string));
                colServerGroupHidden.Width = 618;
                gridGroupAdmin.Columns.Add(colServerGroupHidden);

                gridGroupAdmin.Columns["Server Name"].VisibleIndex = 0;
                gridGroupAdmin.Columns["Server Group Name"].VisibleIndex = 1;
                gridGroupAdmin.Columns["Server Group Name Hidden"].VisibleIndex = 2;

                // All three columns are read-only here, unlike the editable link view.
                gridGroupAdmin.Columns["Server Name"].ReadOnly = true;
                gridGroupAdmin.Columns["Server Group Name"].ReadOnly = true;
                gridGroupAdmin.Columns["Server Group Name Hidden"].ReadOnly = true;
                gridGroupAdmin.Columns["Server Group Name Hidden"].Visible = false;

                GroupAdminGridStyle();

                objclsGroupAdminData = new clsGroupAdminData();
                DataSet objDataSet = objclsGroupAdminData.GetServerGroupJunctionList();

                // The fill loop matches the editable link view: handlers are detached, one grid
                // row is added per data row, and values are converted with ToString.
                if (objDataSet.Tables[0].Rows.Count > 0)
                {
                    gridGroupAdmin.InitializingNewDataRow -= new InitializingNewDataRowEventHandler(gridGroupAdmin_InitializingNewDataRow);
                    dataRowTemplate1.CellValueChanged -= new EventHandler(dataRowTemplate1_CellValueChanged);
                    for (int i = 0; i < objDataSet.Tables[0].Rows.Count; i++)
                    {
                        gridGroupAdmin.BeginInit();
                        gridGroupAdmin.DataRows.AddNew();
                        gridGroupAdmin.DataRows[i].BeginEdit();
                        gridGroupAdmin.DataRows[i].Cells["Server Name"].Value = objDataSet.Tables[0].Rows[i]["ServerName"].ToString();
                        gridGroupAdmin.DataRows[i].Cells["Server Group Name"].Value = objDataSet.Tables[0].Rows[i]["ServerGroupName"].ToString();
                        gridGroupAdmin.DataRows[i].Cells["Server Group Name Hidden"].Value = objDataSet.Tables[0].Rows[i]["ServerGroupName"].ToString();
                        gridGroupAdmin.DataRows[i].EndEdit();
                        gridGroupAdmin.EndInit();
                    }
                    // The current cell is the group cell of the last row. With every column set
                    // read-only above, the ambient read-only check decides whether edit mode is
                    // entered.
                    gridGroupAdmin.CurrentCell = gridGroupAdmin.DataRows[gridGroupAdmin.DataRows.Count - 1].Cells[1];
                    if (!gridGroupAdmin.CurrentCell.IsReadOnlyAmbient)
                    {
                        gridGroupAdmin.CurrentCell.EnterEdit();
                    }
                    gridGroupAdmin.InitializingNewDataRow += new InitializingNewDataRowEventHandler(gridGroupAdmin_InitializingNewDataRow);
                    dataRowTemplate1.CellValueChanged += new EventHandler(dataRowTemplate1_CellValueChanged);
                }
                GridSizeCall();
                // The resize handler is passed null for both sender and e.
                gridGroupAdmin_Resize(null, null);

                // Footer rows are cleared here after loading and sizing. The editable link view
                // clears them before adding columns.
                gridGroupAdmin.FooterRows.Clear();
            }
            catch (Exception ex)
            {
                DevComponents.DotNetBar.MessageBoxEx.Show(this, ex.Message, "FENROTOR Group Admin",
                      MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
            }
        }

        /// <summary>
        /// Builds the editable user list with three description columns. It uses the same
        /// save-prompt gate and ButtonItem handling as the link view, but takes strCurrentItem from
        /// the button's Text and enables the read-from-options-file button.
        /// </summary>
        private void btnUser_Click(object sender, EventArgs e)
        {
            try
            {
                if (e != null)
                {
                    if (sender.ToString() != "Read from Options File")
                    {
                        if ((sender.ToString() != "DevComponents.DotNetBar.ButtonX") |
                            (sender.ToString() == "DevComponents.DotNetBar.ButtonX" &&
                            (sender as ButtonX).Text != "Delete"))
                            DoYouWantToSave(sender, e);
                    }
                }
                Cursor.Current = Cursors.WaitCursor;
                try
                {
                    strCurrentItem = ((ButtonItem)sender).Text;
                    UncheckAllButtons();
                    ((DevComponents.DotNetBar.ButtonItem)sender).Checked = true;
                }
                catch { }
                GridVisible();
                // This view enables btnUserReadFromOptionFile and leaves btnDelete as it was.
                btnUserReadFromOptionFile.Enabled = true;

                // The four visible columns are each 309 wide.
                Column colUserName = new Column("User Name", typeof(string));
                colUserName.Width = 309;
                gridGroupAdmin.Columns.Add(colUserName);
                Column colUserDesc1 = new Column("User Description1", typeof(string));
                colUserDesc1.Width = 309;
                gridGroupAdmin.Columns.Add(colUserDesc1);
                Column colUserDesc2 = new Column("User Description2", typeof(string));
                colUserDesc2.Width = 309;
                gridGroupAdmin.Columns.Add(colUserDesc2);
                Column colUserDesc3 = new Column("User Description3", typeof(string));
                colUserDesc3.Width = 309;
                gridGroupAdmin.Columns.Add(colUserDesc3);
                // The hidden copy of the user name is 1 wide and set invisible below. It receives
                // the name as loaded, so it stays beside the editable User Name.
                Column colUserNameHidden = new Column("User Name Hidden", typeof(string));
                colUserNameHidden.Width = 1;
                gridGroupAdmin.Columns.Add(colUserNameHidden);

                gridGroupAdmin.Columns["User Name"].VisibleIndex = 0;
                gridGroupAdmin.Columns["User Description1"].VisibleIndex = 1;
                gridGroupAdmin.Columns["User Description2"].VisibleIndex = 2;
                gridGroupAdmin.Columns["User Description3"].VisibleIndex = 3;
                gridGroupAdmin.Columns["User Name Hidden"].VisibleIndex = 4;


                gridGroupAdmin.Columns["User Name"].ReadOnly = false;
                gridGroupAdmin.Columns["User Description1"].ReadOnly = false;
                gridGroupAdmin.Columns["User Description2"].ReadOnly = false;
                gridGroupAdmin.Columns["User Description3"].ReadOnly = false;
                gridGroupAdmin.Columns["User Name Hidden"].ReadOnly = true;
                gridGroupAdmin.Columns["User Name Hidden"].Visible = false;

                GroupAdminGridStyle();

                objclsGroupAdminData = new clsGroupAdminData();
                DataSet objDataSet = objclsGroupAdminData.GetUserList();

                if (objDataSet.Tables[0].Rows.Count > 0)
                {
                    gridGroupAdmin.InitializingNewDataRow -= new InitializingNewDataRowEventHandler(gridGroupAdmin_InitializingNewDataRow);
                    dataRowTemplate1.CellValueChanged -= new EventHandler(dataRowTemplate1_CellValueChanged);
                    for (int i = 0; i < objDataSet.Tables[0].Rows.Count; i++)
                    {
                        gridGroupAdmin.BeginInit();
                        gridGroupAdmin.DataRows.AddNew();
                        gridGroupAdmin.DataRows[i].BeginEdit();
                        // The visible and hidden name cells get the same UserName value at load.
                        // The description cells map UserDescription1 to UserDescription3 in order.
                        gridGroupAdmin.DataRows[i].Cells["User Name"].Value = objDataSet.Tables[0].Rows[i]["UserName"].ToString();
                        gridGroupAdmin.DataRows[i].Cells["User Name Hidden"].Value = objDataSet.Tables[0].Rows[i]["UserName"].ToString();
                        gridGroupAdmin.DataRows[i].Cells["User Description1"].Value = objDataSet.Tables[0].Rows[i]["UserDescription1"].ToString();
                        gridGroupAdmin.DataRows[i].Cells["User Description2"].Value = objDataSet.Tables[0].Rows[i]["UserDescription2"].ToString();
                        gridGroupAdmin.DataRows[i].Cells["User Description3"].Value = objDataSet.Tables[0].Rows[i]["UserDescription3"].ToString();
                        gridGroupAdmin.DataRows[i].EndEdit();
                        gridGroupAdmin.EndInit();
                    }    
                    // Starts on the last row's first cell, which is User Name by column add order,
                    // and enters edit if that cell is not read-only.
                    gridGroupAdmin.CurrentCell = gridGroupAdmin.DataRows[gridGroupAdmin.DataRows.Count - 1].Cells[0];
                    if (!gridGroupAdmin.CurrentCell.IsReadOnlyAmbient)
                    {
                        gridGroupAdmin.CurrentCell.EnterEdit();
                    }
                    gridGroupAdmin.InitializingNewDataRow += new InitializingNewDataRowEventHandler(gridGroupAdmin_InitializingNewDataRow);
                    dataRowTemplate1.CellValueChanged += new EventHandler(dataRowTemplate1_CellValueChanged);
                }
                GridSizeCall();
                gridGroupAdmin_Resize(sender, e);
                Cursor.Current = Cursors.Default;

            }
            catch (Exception ex)
            {
                DevComponents.DotNetBar.MessageBoxEx.Show(this, ex.Message, "FENROTOR Group Admin",
                      MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
            }
        }

        /// <summary>
        /// Builds the editable user group list. It follows the same save-prompt, button and fill
        /// steps as the user view, with an integer column for a license override.
        /// </summary>
        private void btnUserGroup_Click(object sender, EventArgs e)
        {

            try
            {
                if (e != null)
                {
                    if (sender.ToString() != "Read from Options File")
                    {
                        if ((sender.ToString() != "DevComponents.DotNetBar.ButtonX") |
                            (sender.ToString() == "DevComponents.DotNetBar.ButtonX" &&
                            (sender as ButtonX).Text != "Delete"))
                            DoYouWantToSave(sender, e);
                    }
                }
                Cursor.Current = Cursors.WaitCursor;
                try
                {
                    strCurrentItem = ((ButtonItem)sender).Text;
                    UncheckAllButtons();
                    ((DevComponents.DotNetBar.ButtonItem)sender).Checked = true;
                }
                catch { }
                GridVisible();
                btnUserReadFromOptionFile.Enabled = true;

                Column colUserGroupName = new Column("User Group Name", typeof(string));
                // The three visible columns are each 412 wide, and the hidden copy of the group
                // name is 1 wide.
                colUserGroupName.Width = 412;
                gridGroupAdmin.Columns.Add(colUserGroupName);
                Column colUserGroupDesc = new Column("User Group Description", typeof(string));
                colUserGroupDesc.Width = 412;
                gridGroupAdmin.Columns.Add(colUserGroupDesc);
                // This column is typed int, so its cells hold numbers and not text.
                Column colMaxLic = new Column("Override Available Licenses", typeof(int));
                colMaxLic.Width = 412;
                gridGroupAdmin.Columns.Add(colMaxLic);
                Column colUserGroupNameHidden = new Column("User Group Name Hidden", typeof(string));
                colUserGroupNameHidden.Width = 1;
                gridGroupAdmin.Columns.Add(colUserGroupNameHidden);

                gridGroupAdmin.Columns["User Group Name"].VisibleIndex = 0;
                gridGroupAdmin.Columns["User Group Description"].VisibleIndex = 1;
                gridGroupAdmin.Columns["Override Available Licenses"].VisibleIndex = 2;
                gridGroupAdmin.Columns["User Group Name Hidden"].VisibleIndex = 3;


                gridGroupAdmin.Columns["User Group Name"].ReadOnly = false;
                gridGroupAdmin.Columns["User Group Description"].ReadOnly = false;
                gridGroupAdmin.Columns["Override Available Licenses"].ReadOnly = false;
                gridGroupAdmin.Columns["User Group Name Hidden"].ReadOnly = true;
                gridGroupAdmin.Columns["User Group Name Hidden"].Visible = false;

                GroupAdminGridStyle();

                objclsGroupAdminData = new clsGroupAdminData();
                DataSet objDataSet = objclsGroupAdminData.GetUserGroupList();

                if (objDataSet.Tables[0].Rows.Count > 0)
                {
                    gridGroupAdmin.InitializingNewDataRow -= new InitializingNewDataRowEventHandler(gridGroupAdmin_InitializingNewDataRow);
                    dataRowTemplate1.CellValueChanged -= new EventHandler(dataRowTemplate1_CellValueChanged);
                    for (int i = 0; i < objDataSet.Tables[0].Rows.Count; i++)
                    {
                        gridGroupAdmin.BeginInit();
                        gridGroupAdmin.DataRows.AddNew();
                        gridGroupAdmin.DataRows[i].BeginEdit();
                        // GroupName fills both the editable name cell and its hidden copy at load.
                        gridGroupAdmin.DataRows[i].Cells["User Group Name"].Value = objDataSet.Tables[0].Rows[i]["GroupName"].ToString();
                        gridGroupAdmin.DataRows[i].Cells["User Group Name Hidden"].Value = objDataSet.Tables[0].Rows[i]["GroupName"].ToString();
                        gridGroupAdmin.DataRows[i].Cells["User Group Description"].Value = objDataSet.Tables[0].Rows[i]["GroupDescription"].ToString();
                        // A null MaxLic is shown as 0, and any other value goes through
                        // Convert.ToInt32. A stored 25 shows as 25, and DBNull shows as 0, the
                        // same as a stored 0.
                        if (objDataSet.Tables[0].Rows[i]["MaxLic"] != DBNull.Value)
                        {
                            gridGroupAdmin.DataRows[i].Cells["Override Available Licenses"].Value =
                                Convert.ToInt32(objDataSet.Tables[0].Rows[i]["MaxLic"]);
                        }
                        else
                        {
                            gridGroupAdmin.DataRows[i].Cells["Override Available Licenses"].Value = 0;
                        }
                        gridGroupAdmin.DataRows[i].EndEdit();
                        gridGroupAdmin.EndInit();
                    }
                    // Starts on the last row's User Group Name cell, which is the first cell by
                    // add order.
                    gridGroupAdmin.CurrentCell = gridGroupAdmin.DataRows[gridGroupAdmin.DataRows.Count - 1].Cells[0];
                    if (!gridGroupAdmin.CurrentCell.IsReadOnlyAmbient)
                    {
                        gridGroupAdmin.CurrentCell.EnterEdit();
                    }
                    gridGroupAdmin.InitializingNewDataRow += new InitializingNewDataRowEventHandler(gridGroupAdmin_InitializingNewDataRow);
                    dataRowTemplate1.CellValueChanged += new EventHandler(dataRowTemplate1_CellValueChanged);
                }
                GridSizeCall();
                gridGroupAdmin_Resize(sender, e);
                Cursor.Current = Cursors.Default;
            }
            catch (Exception ex)
            {
                DevComponents.DotNetBar.MessageBoxEx.Show(this, ex.Message, "FENROTOR Group Admin",
                      MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
            }
        }

        /// <summary>
        /// bFilteredButton is set before the call, so it already holds false while
        /// UserAndGroupCommon runs with its filter argument false.
        /// </summary>
        private void btnUserAndGroup_Click(object sender, EventArgs e)
        {
            bFilteredButton = false;
            UserAndGroupCommon(sender, e, false);
        }

        /// <summary>
        /// Same as the unfiltered handler, but the field and the argument are both true.
        /// </summary>
        private void btnUserAndGroupFiltered_Click(object sender, EventArgs e)
        {
            bFilteredButton = true;
            UserAndGroupCommon(sender, e, true);
        }
    }
}
