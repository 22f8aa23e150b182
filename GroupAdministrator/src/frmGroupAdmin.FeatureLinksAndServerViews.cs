/*
 * Builds the grid views for feature-to-group links and for servers and server groups on the group
 * administration form. A view handler may first ask whether to save pending changes, then marks
 * the clicked ribbon button and records the current view in strCurrentItem, adds the view's
 * columns, loads rows from a fresh clsGroupAdminData query and finally resizes the grid. While
 * query rows are copied in, the grid's new-row and cell-change handlers are detached so that
 * loading does not count as user editing, then attached again. Every view adds a hidden, read-only
 * column holding a copy of one name column as it was loaded, so the loaded value stays on the row
 * after the visible cell is edited. Any exception ends up in a message box instead of leaving the
 * handler.
 */
using System;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using DevComponents.DotNetBar;
using DevComponents.DotNetBar.Charts;
using Xceed.Grid;
using Xceed.Grid.Editors;
using Xceed.Editors;
using System.Data;
using System.Text.RegularExpressions;
using Microsoft.Win32;
using GroupAdminWildCard_DLL;

namespace Group_Administrator
{
    public partial class frmGroupAdmin : Office2007RibbonForm
    {
        /// <summary>
        /// Builds the editable feature-to-group link view; bFiltered chooses between the filtered
        /// and the full link query. The sender is expected to be a ButtonItem whose Tag identifies
        /// the view.
        /// </summary>
        private void FeatureAndGroupCommon(object sender, EventArgs e, bool bFiltered)
        {
            try
            {
                // The save prompt is skipped when there are no event args or when the sender's
                // string form is "Read from Options File", so those calls load the view without
                // asking.
                if (e != null && sender.ToString() != "Read from Options File")
                {
                    // A ButtonX whose text is "Delete" also skips the prompt. The cast on the
                    // right runs only after the type-name test succeeds, so it cannot fail here.
                    if ((sender.ToString() != "DevComponents.DotNetBar.ButtonX") | ((sender.ToString() == "DevComponents.DotNetBar.ButtonX") && ((ButtonX)sender).Text != "Delete"))
                    {
                        DoYouWantToSave(sender, e);
                    }
                }

                // If the sender is not a ButtonItem, the cast throws, the empty catch skips the
                // button updates, and the view still loads with the wait cursor already set.
                try
                {
                    Cursor.Current = Cursors.WaitCursor;
                    ButtonItem btnClicked = (ButtonItem)sender;
                    // This view records the button's Tag, while the server views record the
                    // button's Text.
                    strCurrentItem = btnClicked.Tag.ToString();
                    UncheckAllButtons();
                    btnClicked.Checked = true;
                }
                catch
                { }
                
                GridVisible();
                btnDelete.Enabled = false;
                btnDelete.Visible = false;
                gridGroupAdmin.FooterRows.Clear();

                // Each column starts 618 wide; GridSizeCall and the resize handler at the end may
                // adjust this.
                Column columnFeatureName = new Column("Feature Name", typeof(string));
                columnFeatureName.Width = 618;
                gridGroupAdmin.Columns.Add(columnFeatureName);

                Column columnFeatureGroup = new Column("Feature Group Name", typeof(string));
                columnFeatureGroup.Width = 618;
                gridGroupAdmin.Columns.Add(columnFeatureGroup);

                // Keeps the group name as loaded. It is read-only and hidden, so later edits to
                // the visible group cell leave this copy unchanged.
                Column columnFeatureGroupHidden = new Column("Feature Group Name Hidden", typeof(string));
                columnFeatureGroupHidden.Width = 618;
                gridGroupAdmin.Columns.Add(columnFeatureGroupHidden);

                gridGroupAdmin.Columns["Feature Name"].VisibleIndex = 0;
                gridGroupAdmin.Columns["Feature Group Name"].VisibleIndex = 1;
                gridGroupAdmin.Columns["Feature Group Name Hidden"].VisibleIndex = 2;
                // Both visible columns start editable, but each becomes read-only further down if
                // its drop-down list would be empty.
                gridGroupAdmin.Columns["Feature Name"].ReadOnly = false;
                gridGroupAdmin.Columns["Feature Group Name"].ReadOnly = false;
                gridGroupAdmin.Columns["Feature Group Name Hidden"].ReadOnly = true;
                gridGroupAdmin.Columns["Feature Group Name Hidden"].Visible = false;
                GroupAdminGridStyle();
                
                objclsGroupAdminData = new clsGroupAdminData();

                DataSet dsFeatureGroupLinks;
                // Both queries are read through Tables[0]. An empty table skips loading, and a
                // missing table throws into the outer catch.
                if (bFiltered)
                {
                    dsFeatureGroupLinks = objclsGroupAdminData.GetAppGroupJunctionListFiltered();
                }
                else
                {
                    dsFeatureGroupLinks = objclsGroupAdminData.GetAppGroupJunctionList();
                }
                           
                // With no links, no rows are added, the focus step is skipped, and the event
                // handlers are neither detached nor reattached.
                if (dsFeatureGroupLinks.Tables[0].Rows.Count > 0)
                {
                    // Detached so that AddNew and the cell assignments below do not run new-row
                    // initialization or change tracking for loaded data.
                    gridGroupAdmin.InitializingNewDataRow -= new InitializingNewDataRowEventHandler(gridGroupAdmin_InitializingNewDataRow);
                    dataRowTemplate1.CellValueChanged -= new System.EventHandler(this.dataRowTemplate1_CellValueChanged);
                    // Addressing DataRows by i requires the grid to hold no data rows before
                    // the loop, so that each AddNew lands at index i.
                    for (int i = 0; i < dsFeatureGroupLinks.Tables[0].Rows.Count; i++)
                    {
                        // Each row is added and filled inside its own BeginInit/EndInit pair.
                        gridGroupAdmin.BeginInit();
                        gridGroupAdmin.DataRows.AddNew();
                        gridGroupAdmin.DataRows[i].BeginEdit();

                        // A null AppName or AppGroupName is DBNull, whose ToString gives an empty
                        // string, so such cells load as "" and are not left null.
                        gridGroupAdmin.DataRows[i].Cells["Feature Name"].Value = dsFeatureGroupLinks.Tables[0].Rows[i]["AppName"].ToString();
                        gridGroupAdmin.DataRows[i].Cells["Feature Group Name"].Value = dsFeatureGroupLinks.Tables[0].Rows[i]["AppGroupName"].ToString();
                        gridGroupAdmin.DataRows[i].Cells["Feature Group Name Hidden"].Value = dsFeatureGroupLinks.Tables[0].Rows[i]["AppGroupName"].ToString();
                        gridGroupAdmin.DataRows[i].EndEdit();
                        gridGroupAdmin.EndInit();
                    }
                    // Focus goes to the Feature Group Name cell of the last loaded row. With three
                    // rows, lastRowIndex is 2.
                    int lastRowIndex = gridGroupAdmin.DataRows.Count - 1;
                    gridGroupAdmin.CurrentCell = gridGroupAdmin.DataRows[lastRowIndex].Cells[1];

                    // Edit mode is entered only when the focused cell is writable; the cell sits
                    // in the Feature Group Name column set editable above.
                    if (!gridGroupAdmin.CurrentCell.IsReadOnlyAmbient)
                    {
                        gridGroupAdmin.CurrentCell.EnterEdit();
                    }
                    // Reattached only after every loaded row is in place, so rows the user adds
                    // afterwards go through the normal handlers.
                    gridGroupAdmin.InitializingNewDataRow += new InitializingNewDataRowEventHandler(gridGroupAdmin_InitializingNewDataRow);
                    dataRowTemplate1.CellValueChanged += new System.EventHandler(this.dataRowTemplate1_CellValueChanged);
                }
                
                // New editor objects replace those of any earlier view. If there are no links, the
                // default editor made here is never attached to a column.
                comboEditor2 = new ComboBoxEditor();
                templateComboBox2 = new Xceed.Editors.WinComboBox();

                if (dsFeatureGroupLinks.Tables[0].Rows.Count > 0)
                {
                    foreach (System.Data.DataRow drAppGroupRow in dsFeatureGroupLinks.Tables[0].Rows)
                    {
                        // Choices come from the AppName of each link row, one entry per row with
                        // no de-duplication. A feature linked to two groups therefore appears
                        // twice, and in filtered mode only features from the filtered rows are
                        // offered.
                        templateComboBox2.Items.Add(new string[] { drAppGroupRow["AppName"].ToString() });
                    }
                    // Restricts the cell to values from the list.
                    templateComboBox2.AllowFreeText = false;

                    comboEditor2 = new ComboBoxEditor(templateComboBox2);
                    columnFeatureName.CellEditorManager = comboEditor2;
                }
                else
                {
                    // Without link rows there is nothing to choose from, so the feature column
                    // cannot be edited.
                    gridGroupAdmin.Columns["Feature Name"].ReadOnly = true;
                }
                objclsGroupAdminData = new clsGroupAdminData();
                // Group choices come from the full group list, not from the links, so groups with
                // no features can still be picked.
                DataSet dsGroups = objclsGroupAdminData.GetAppGroupList();
                comboEditor = new ComboBoxEditor();
                templateComboBox = new Xceed.Editors.WinComboBox();
                if(dsGroups.Tables[0].Rows.Count > 0)
                {
                    // "None" is always the first choice, ahead of the group names, but only when
                    // at least one group exists.
                    templateComboBox.Items.Add(new string[]{"None"});
                    foreach (System.Data.DataRow drRow in dsGroups.Tables[0].Rows)
                    {
                        templateComboBox.Items.Add(new string[] { drRow["AppGroupName"].ToString() });
                    }
                    templateComboBox.AllowFreeText = false;

                    comboEditor = new ComboBoxEditor(templateComboBox);
                    columnFeatureGroup.CellEditorManager = comboEditor;
                }
                else
                {
                    // With no groups defined, the group column is read-only even though link rows
                    // may be shown.
                    gridGroupAdmin.Columns["Feature Group Name"].ReadOnly = true;
                }
                // Sizing runs before the drop-down sizes are set, so the drop-downs take the
                // column widths after resizing; both lists are 98 high.
                GridSizeCall();
                gridGroupAdmin_Resize(sender, e);
                templateComboBox2.DropDownSize = new Size(gridGroupAdmin.Columns[0].Width, 98);
                templateComboBox.DropDownSize = new Size(gridGroupAdmin.Columns[1].Width, 98);
                Cursor.Current = Cursors.Default;

            }
            catch (Exception ex)
            {
                // The message box shows only the exception text, and the cursor is not reset on
                // this path.
                DevComponents.DotNetBar.MessageBoxEx.Show(this, ex.Message, "FENROTOR Group Admin", MessageBoxButtons.OK, MessageBoxIcon.Information);
            }
        }
        /// <summary>
        /// Read-only variant of the link view. It always uses the unfiltered link list, gives no
        /// save prompt, does not touch the ribbon buttons and attaches no combo editors.
        /// </summary>
        private void FeatureAndFeatureGroupList()
        {
            try
            {
                Cursor.Current = Cursors.WaitCursor;
                // Here the current view is the selected ribbon tab's Name, not a button's Tag or
                // Text.
                strCurrentItem = ribbonControl1.SelectedRibbonTabItem.Name;

                GridVisible();

                Column columnFeatureName = new Column("Feature Name", typeof(string));
                columnFeatureName.Width = 618;
                gridGroupAdmin.Columns.Add(columnFeatureName);

                Column columnFeatureGroup = new Column("Feature Group Name", typeof(string));
                columnFeatureGroup.Width = 618;
                gridGroupAdmin.Columns.Add(columnFeatureGroup);

                Column columnFeatureGroupHidden = new Column("Feature Group Name Hidden", typeof(string));
                columnFeatureGroupHidden.Width = 618;
                gridGroupAdmin.Columns.Add(columnFeatureGroupHidden);

                gridGroupAdmin.Columns["Feature Name"].VisibleIndex = 0;
                gridGroupAdmin.Columns["Feature Group Name"].VisibleIndex = 1;
                gridGroupAdmin.Columns["Feature Group Name Hidden"].VisibleIndex = 2;
                // All three columns are read-only, so the EnterEdit check below stays false and
                // the grid is never put into edit mode.
                gridGroupAdmin.Columns["Feature Name"].ReadOnly = true;
                gridGroupAdmin.Columns["Feature Group Name"].ReadOnly = true;
                gridGroupAdmin.Columns["Feature Group Name Hidden"].ReadOnly = true;
                gridGroupAdmin.Columns["Feature Group Name Hidden"].Visible = false;
                GroupAdminGridStyle();

                objclsGroupAdminData = new clsGroupAdminData();
                // Unlike the editable view, there is no filtered branch here.
                DataSet dsFeatureGroupLinks = objclsGroupAdminData.GetAppGroupJunctionList();
                if (dsFeatureGroupLinks.Tables[0].Rows.Count > 0)
                {
                    gridGroupAdmin.InitializingNewDataRow -= new InitializingNewDataRowEventHandler(gridGroupAdmin_InitializingNewDataRow);
                    dataRowTemplate1.CellValueChanged -= new System.EventHandler(this.dataRowTemplate1_CellValueChanged);
                    for (int i = 0; i < dsFeatureGroupLinks.Tables[0].Rows.Count; i++)
                    {
                        gridGroupAdmin.BeginInit();
                        gridGroupAdmin.DataRows.AddNew();
                        gridGroupAdmin.DataRows[i].BeginEdit();
                        gridGroupAdmin.DataRows[i].Cells["Feature Name"].Value = dsFeatureGroupLinks.Tables[0].Rows[i]["AppName"].ToString();
                        gridGroupAdmin.DataRows[i].Cells["Feature Group Name"].Value = dsFeatureGroupLinks.Tables[0].Rows[i]["AppGroupName"].ToString();
                        gridGroupAdmin.DataRows[i].Cells["Feature Group Name Hidden"].Value = dsFeatureGroupLinks.Tables[0].Rows[i]["AppGroupName"].ToString();
                        gridGroupAdmin.DataRows[i].EndEdit();
                        gridGroupAdmin.EndInit();
                    }
                    int lastRowIndex = gridGroupAdmin.DataRows.Count - 1;
                    gridGroupAdmin.CurrentCell = gridGroupAdmin.DataRows[lastRowIndex].Cells[1];
                    if (!gridGroupAdmin.CurrentCell.IsReadOnlyAmbient)
                    {
                        gridGroupAdmin.CurrentCell.EnterEdit();
                    }
                    gridGroupAdmin.InitializingNewDataRow += new InitializingNewDataRowEventHandler(gridGroupAdmin_InitializingNewDataRow);
                    dataRowTemplate1.CellValueChanged += new System.EventHandler(this.dataRowTemplate1_CellValueChanged);
                }
                
                GridSizeCall();
                // Called without a sender or event args, since this method receives neither.
                gridGroupAdmin_Resize(null, null);
                // Footer rows are cleared after sizing here; the editable link view clears them
                // before adding its columns.
                gridGroupAdmin.FooterRows.Clear();
            }
            catch (Exception ex)
            {
                DevComponents.DotNetBar.MessageBoxEx.Show(this, ex.Message, "FENROTOR Group Admin", MessageBoxButtons.OK, MessageBoxIcon.Information);
            }
        }

        /// <summary>
        /// Builds the editable server view: name, description and a license override per server,
        /// using the same save-prompt and button-marking steps as the link view.
        /// </summary>
        private void btnServer_Click(object sender, EventArgs e)
        {
            try
            {
                if (e != null && sender.ToString() != "Read from Options File")
                {
                    if ((sender.ToString() != "DevComponents.DotNetBar.ButtonX") | ((sender.ToString() == "DevComponents.DotNetBar.ButtonX") && ((ButtonX)sender).Text != "Delete"))
                    {
                        DoYouWantToSave(sender, e);
                    }
                }

                try
                {
                    Cursor.Current = Cursors.WaitCursor;
                    ButtonItem btnClicked = (ButtonItem)sender;
                    // Server views record the button's Text in strCurrentItem.
                    strCurrentItem = btnClicked.Text;
                    UncheckAllButtons();
                    btnClicked.Checked = true;
                }
                catch
                { }

                GridVisible();

                // Three visible columns of 412 each; the hidden copy below is 1 wide and not
                // visible.
                Column columnServerName = new Column("Server Name", typeof(string));
                columnServerName.Width = 412;
                gridGroupAdmin.Columns.Add(columnServerName);

                Column columnServerDesc = new Column("Server Description", typeof(string));
                columnServerDesc.Width = 412;
                gridGroupAdmin.Columns.Add(columnServerDesc);

                // Typed as int, so the cell holds a number and not text.
                Column columnOverideLicense = new Column("Override Available Licenses", typeof(int));
                columnOverideLicense.Width = 412;
                gridGroupAdmin.Columns.Add(columnOverideLicense);

                // Keeps the server name as loaded, read-only and hidden, so it survives edits to
                // the visible name.
                Column columnServerNameHidden = new Column("Server Name Hidden", typeof(string));
                columnServerNameHidden.Width = 1;
                gridGroupAdmin.Columns.Add(columnServerNameHidden);

                gridGroupAdmin.Columns["Server Name"].VisibleIndex = 0;
                gridGroupAdmin.Columns["Server Description"].VisibleIndex = 1;
                gridGroupAdmin.Columns["Override Available Licenses"].VisibleIndex = 2;
                gridGroupAdmin.Columns["Server Name Hidden"].VisibleIndex = 3;
                gridGroupAdmin.Columns["Server Name"].ReadOnly = false;
                gridGroupAdmin.Columns["Server Description"].ReadOnly = false;
                gridGroupAdmin.Columns["Override Available Licenses"].ReadOnly = false;
                gridGroupAdmin.Columns["Server Name Hidden"].ReadOnly = true;
                gridGroupAdmin.Columns["Server Name Hidden"].Visible = false;
                GroupAdminGridStyle();

                objclsGroupAdminData = new clsGroupAdminData();
                // Rows are read from Tables[0], using ServerName, Description and MaxLic.
                DataSet dsServers = objclsGroupAdminData.GetServerNameList();

                if (dsServers.Tables[0].Rows.Count > 0)
                {
                    gridGroupAdmin.InitializingNewDataRow -= new InitializingNewDataRowEventHandler(gridGroupAdmin_InitializingNewDataRow);
                    dataRowTemplate1.CellValueChanged -= new System.EventHandler(this.dataRowTemplate1_CellValueChanged);
                    for (int i = 0; i < dsServers.Tables[0].Rows.Count; i++)
                    {
                        gridGroupAdmin.BeginInit();
                        gridGroupAdmin.DataRows.AddNew();
                        gridGroupAdmin.DataRows[i].BeginEdit();

                        gridGroupAdmin.DataRows[i].Cells["Server Name"].Value = dsServers.Tables[0].Rows[i]["ServerName"].ToString();
                        gridGroupAdmin.DataRows[i].Cells["Server Name Hidden"].Value = dsServers.Tables[0].Rows[i]["ServerName"].ToString();
                        gridGroupAdmin.DataRows[i].Cells["Server Description"].Value = dsServers.Tables[0].Rows[i]["Description"].ToString();
                        // A null MaxLic is shown as 0: MaxLic 25 loads as 25, and DBNull loads as
                        // 0.
                        if (dsServers.Tables[0].Rows[i]["MaxLic"] != DBNull.Value)
                        {
                            // Convert.ToInt32 throws on a value that is not numeric or does not
                            // fit in an int. The loop then stops, the rows already added stay in
                            // the grid, and the message box shows the error.
                            gridGroupAdmin.DataRows[i].Cells["Override Available Licenses"].Value = Convert.ToInt32(dsServers.Tables[0].Rows[i]["MaxLic"]);
                        }
                        else
                        {
                            gridGroupAdmin.DataRows[i].Cells["Override Available Licenses"].Value = 0;
                        }
                        gridGroupAdmin.DataRows[i].EndEdit();
                        gridGroupAdmin.EndInit();
                    }
                    int lastRowIndex = gridGroupAdmin.DataRows.Count - 1;
                    // Focus goes to the Server Name cell, column 0, of the last row; the link
                    // views focus column 1 instead.
                    gridGroupAdmin.CurrentCell = gridGroupAdmin.DataRows[lastRowIndex].Cells[0];

                    if (!gridGroupAdmin.CurrentCell.IsReadOnlyAmbient)
                    {
                        gridGroupAdmin.CurrentCell.EnterEdit();
                    }
                    gridGroupAdmin.InitializingNewDataRow += new InitializingNewDataRowEventHandler(gridGroupAdmin_InitializingNewDataRow);
                    dataRowTemplate1.CellValueChanged += new System.EventHandler(this.dataRowTemplate1_CellValueChanged);
                }
                
                GridSizeCall();
                gridGroupAdmin_Resize(sender, e);
                Cursor.Current = Cursors.Default;
            }
            catch (Exception ex)
            {
                DevComponents.DotNetBar.MessageBoxEx.Show(this, ex.Message, "FENROTOR Group Admin", MessageBoxButtons.OK, MessageBoxIcon.Information);
            }
        }

        /// <summary>
        /// Same flow as the server view, but for server groups, with the same columns and width
        /// rules.
        /// </summary>
        private void btnServerGroup_Click(object sender, EventArgs e)
        {
            try
            {
                if (e != null && sender.ToString() != "Read from Options File")
                {
                    if ((sender.ToString() != "DevComponents.DotNetBar.ButtonX") | ((sender.ToString() == "DevComponents.DotNetBar.ButtonX") && ((ButtonX)sender).Text != "Delete"))
                    {
                        DoYouWantToSave(sender, e);
                    }
                }

                try
                {
                    Cursor.Current = Cursors.WaitCursor;
                    ButtonItem btnClicked = (ButtonItem)sender;
                    strCurrentItem = btnClicked.Text;
                    UncheckAllButtons();
                    btnClicked.Checked = true;
                }
                catch
                { }

                GridVisible();
                
                Column columnServerGroupName = new Column("Server Group Name", typeof(string));
                columnServerGroupName.Width = 412;
                gridGroupAdmin.Columns.Add(columnServerGroupName);

                Column columnServerGroupDesc = new Column("Server Group Description", typeof(string));
                columnServerGroupDesc.Width = 412;
                gridGroupAdmin.Columns.Add(columnServerGroupDesc);

                Column columnOverideLicense = new Column("Override Available Licenses", typeof(int));
                columnOverideLicense.Width = 412;
                gridGroupAdmin.Columns.Add(columnOverideLicense);

                Column columnServerGroupNameHidden = new Column("Server Group Name Hidden", typeof(string));
                columnServerGroupNameHidden.Width = 1;
                gridGroupAdmin.Columns.Add(columnServerGroupNameHidden);

                gridGroupAdmin.Columns["Server Group Name"].VisibleIndex = 0;
                gridGroupAdmin.Columns["Server Group Description"].VisibleIndex = 1;
                gridGroupAdmin.Columns["Override Available Licenses"].VisibleIndex = 2;
                gridGroupAdmin.Columns["Server Group Name Hidden"].VisibleIndex = 3;
                gridGroupAdmin.Columns["Server Group Name"].ReadOnly = false;
                gridGroupAdmin.Columns["Server Group Description"].ReadOnly = false;
                gridGroupAdmin.Columns["Override Available Licenses"].ReadOnly = false;
                gridGroupAdmin.Columns["Server Group Name Hidden"].ReadOnly = true;
                gridGroupAdmin.Columns["Server Group Name Hidden"].Visible = false;
                GroupAdminGridStyle();

                objclsGroupAdminData = new clsGroupAdminData();
                // Rows are read from Tables[0], using ServerGroupName, Description and MaxLic.
                DataSet dsServerGroups = objclsGroupAdminData.GetServerGroupList();

                if (dsServerGroups.Tables[0].Rows.Count > 0)
                {
                    gridGroupAdmin.InitializingNewDataRow -= new InitializingNewDataRowEventHandler(gridGroupAdmin_InitializingNewDataRow);
                    dataRowTemplate1.CellValueChanged -= new System.EventHandler(this.dataRowTemplate1_CellValueChanged);
                    for (int i = 0; i < dsServerGroups.Tables[0].Rows.Count; i++)
                    {
                        gridGroupAdmin.BeginInit();
                        gridGroupAdmin.DataRows.AddNew();
                        gridGroupAdmin.DataRows[i].BeginEdit();

                        gridGroupAdmin.DataRows[i].Cells["Server Group Name"].Value = dsServerGroups.Tables[0].Rows[i]["ServerGroupName"].ToString();
                        // Keeps the group name as loaded, in the hidden read-only column.
                        gridGroupAdmin.DataRows[i].Cells["Server Group Name Hidden"].Value = dsServerGroups.Tables[0].Rows[i]["ServerGroupName"].ToString();
                
                        gridGroupAdmin.DataRows[i].Cells["Server Group Description"].Value = dsServerGroups.Tables[0].Rows[i]["Description"].ToString();
                        
                        // As in the server view, a null MaxLic shows as 0 and a value that cannot
                        // be converted throws into the outer catch.
                        if (dsServerGroups.Tables[0].Rows[i]["MaxLic"] != DBNull.Value)
                        {
                            gridGroupAdmin.DataRows[i].Cells["Override Available Licenses"].Value = Convert.ToInt32(dsServerGroups.Tables[0].Rows[i]["MaxLic"]);
                        }
                        else
                        {
                            gridGroupAdmin.DataRows[i].Cells["Override Available Licenses"].Value = 0;
                        }
                        gridGroupAdmin.DataRows[i].EndEdit();
                        gridGroupAdmin.EndInit();
                    }
                    int lastRowIndex = gridGroupAdmin.DataRows.Count - 1;
                    // With three groups loaded, the Server Group Name cell of row 2 receives focus
                    // and enters edit mode.
                    gridGroupAdmin.CurrentCell = gridGroupAdmin.DataRows[lastRowIndex].Cells[0];
                    if (!gridGroupAdmin.CurrentCell.IsReadOnlyAmbient)
                    {
                        gridGroupAdmin.CurrentCell.EnterEdit();
                    }
                    gridGroupAdmin.InitializingNewDataRow += new InitializingNewDataRowEventHandler(gridGroupAdmin_InitializingNewDataRow);
                    dataRowTemplate1.CellValueChanged += new System.EventHandler(this.dataRowTemplate1_CellValueChanged);
                }

                GridSizeCall();
                gridGroupAdmin_Resize(sender,e);
                Cursor.Current = Cursors.Default;
            }
            catch (Exception ex)
            {
                DevComponents.DotNetBar.MessageBoxEx.Show(this, ex.Message, "FENROTOR Group Admin", MessageBoxButtons.OK, MessageBoxIcon.Information);
            }
        }

        private void btnServerAndGroup_Click(object sender, EventArgs e)
        {
            // The flag is set before the shared routine runs, so anything that runs during it
            // already sees the unfiltered choice.
            bFilteredButton = false;
            ServerAndGroupCommon(sender, e, false);
        }

        private void btnServerAndGroupFiltered_Click(object sender, EventArgs e)
        {
            // Same as the unfiltered handler, except that the flag and the argument select the
            // filtered variant.
            bFilteredButton = true;
            ServerAndGroupCommon(sender, e, true);
        }
    }
}
