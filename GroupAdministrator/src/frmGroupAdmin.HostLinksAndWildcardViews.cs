/*
 * Fills the shared gridGroupAdmin grid with one of four views loaded through clsGroupAdminData:
 * host-to-host-group links (editable, optionally filtered), the same links read-only, and feature
 * or server wildcards mapped to item groups. The loaders follow one sequence: check whether to
 * call DoYouWantToSave, mark the clicked ribbon button and record strCurrentItem, call
 * GridVisible, add and configure columns, and copy dataset rows into the grid with the
 * row-initializing and cell-changed handlers detached. They then attach drop-down editors and call
 * the sizing methods. Group and wildcard columns each have a hidden read-only twin that receives
 * the same loaded value. The form fields strCurrentItem, objclsGroupAdminData, comboEditor and
 * templateComboBox are overwritten on each load, so they only describe the view shown last.
 */
using System;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using DevComponents.DotNetBar;
using DevComponents.DotNetBar.Controls;
using System.IO;
using DevComponents.Editors;
using Xceed.Grid.Editors;
using Xceed.Editors;

namespace Group_Administrator
{
    public partial class frmGroupAdmin : DevComponents.DotNetBar.Office2007RibbonForm
    {
        /// <summary>
        /// Builds the editable host view, with Host Name and Host Group Name columns backed by
        /// drop-down editors. Rows come from GetUserNameHostGroupListFiltered when bFiltered is
        /// true and from GetUserNameHostGroupList otherwise. A null e skips the save prompt, so the
        /// method can be called without a real click. The sender is expected to be a ButtonItem
        /// whose Tag supplies strCurrentItem, and any exception is shown in a message box rather
        /// than thrown.
        /// </summary>
        private void HostAndGroupCommon(object sender, EventArgs e, Boolean bFiltered)
        {
            try
            {
                if (e != null)
                {
                    // A sender whose ToString() is "Read from Options File" never triggers the
                    // save prompt.
                    if (sender.ToString() != "Read from Options File")
                    {
                        // The non-short-circuit | evaluates both sides, and the && keeps the
                        // ButtonX cast from running unless the type-name text matches. For a
                        // ButtonX labelled Delete, both sides are false and there is no prompt.
                        // For a ButtonX labelled anything else, the right side is true. For any
                        // other sender, the left side is true.
                        if (sender.ToString() != "DevComponents.DotNetBar.ButtonX" | (sender.ToString() == "DevComponents.DotNetBar.ButtonX" && (sender as ButtonX).Text != "Delete"))
                        {
                            DoYouWantToSave(sender, e);
                        }
                    }
                }
                try
                {
                    System.Windows.Forms.Cursor.Current = Cursors.WaitCursor;
                    // If sender is not a ButtonItem, or its Tag is null, the exception is
                    // swallowed by the empty catch below. strCurrentItem and the checked buttons
                    // then stay as they were, but the wait cursor has already been set.
                    ButtonItem btnClicked = (ButtonItem)sender;
                    strCurrentItem = btnClicked.Tag.ToString();
                    UncheckAllButtons();
                    btnClicked.Checked = true;
                }
                catch
                {
                }
                GridVisible();
                // In this view the Delete button is disabled and hidden, and reading from the
                // options file is disabled.
                btnDelete.Enabled = false;
                btnDelete.Visible = false;
                btnHostReadFromOptionFile.Enabled = false;
                //Remove the footer if visible
                gridGroupAdmin.FooterRows.Clear();
                // Each of the three columns starts 618 wide; the hidden one keeps that width but
                // is never shown.
                Xceed.Grid.Column colHostName = new Xceed.Grid.Column("Host Name", typeof(String));
                colHostName.Width = 618;
                gridGroupAdmin.Columns.Add(colHostName);
                Xceed.Grid.Column colHostGroupName = new Xceed.Grid.Column("Host Group Name", typeof(String));
                colHostGroupName.Width = 618;
                gridGroupAdmin.Columns.Add(colHostGroupName);
                // Receives the same group name as the visible column at load time. Because it is
                // read-only and invisible, it keeps the loaded value while the visible cell may be
                // edited.
                Xceed.Grid.Column colHostGroupNameHidden = new Xceed.Grid.Column("Host Group Name Hidden", typeof(String));
                colHostGroupNameHidden.Width = 618;
                gridGroupAdmin.Columns.Add(colHostGroupNameHidden);
                gridGroupAdmin.Columns["Host Name"].VisibleIndex = 0;
                gridGroupAdmin.Columns["Host Group Name"].VisibleIndex = 1;
                gridGroupAdmin.Columns["Host Group Name Hidden"].VisibleIndex = 2;
                gridGroupAdmin.Columns["Host Name"].ReadOnly = false;

                gridGroupAdmin.Columns["Host Group Name"].ReadOnly = false;
                gridGroupAdmin.Columns["Host Group Name Hidden"].ReadOnly = true;
                gridGroupAdmin.Columns["Host Group Name Hidden"].Visible = false;

                // A new data object is created for each load and replaces the one the previous
                // view stored in the field.
                objclsGroupAdminData = new clsGroupAdminData();

                DataSet ds;
                if (bFiltered)
                {
                    ds = objclsGroupAdminData.GetUserNameHostGroupListFiltered();
                }
                else
                {
                    ds = objclsGroupAdminData.GetUserNameHostGroupList();
                }
                // On an empty table, no rows are copied, no current cell is set, and the handlers
                // are neither detached nor reattached.
                if (ds.Tables[0].Rows.Count > 0)
                {
                    // The handlers are detached so that adding and filling rows in code does not
                    // run them; both are reattached once the loop ends. In C#, removing a handler
                    // that is not attached does nothing.
                    gridGroupAdmin.InitializingNewDataRow -= new Xceed.Grid.InitializingNewDataRowEventHandler(gridGroupAdmin_InitializingNewDataRow);
                    dataRowTemplate1.CellValueChanged -= new EventHandler(dataRowTemplate1_CellValueChanged);
                    // Row i of the grid is written after AddNew, which matches the row just added
                    // only while the grid held no data rows when the loop began.
                    for (int i = 0; i < ds.Tables[0].Rows.Count; i++)
                    {
                        // Each row is wrapped in its own BeginInit/EndInit and BeginEdit/EndEdit
                        // pair, and all three cells are set between them.
                        gridGroupAdmin.BeginInit();
                        this.gridGroupAdmin.DataRows.AddNew();
                        this.gridGroupAdmin.DataRows[i].BeginEdit();
                        this.gridGroupAdmin.DataRows[i].Cells["Host Name"].Value = ds.Tables[0].Rows[i]["HostName"].ToString();
                        this.gridGroupAdmin.DataRows[i].Cells["Host Group Name"].Value = ds.Tables[0].Rows[i]["HostGroupName"].ToString();
                        this.gridGroupAdmin.DataRows[i].Cells["Host Group Name Hidden"].Value = ds.Tables[0].Rows[i]["HostGroupName"].ToString();
                        this.gridGroupAdmin.DataRows[i].EndEdit();
                        gridGroupAdmin.EndInit();
                    }

                    // The focus goes to the last row's cell at index 1, the Host Group Name column
                    // in add order. For example, 3 loaded rows give DataRows.Count - 1 = 2, which
                    // is the third row.
                    gridGroupAdmin.CurrentCell = this.gridGroupAdmin.DataRows[this.gridGroupAdmin.DataRows.Count - 1].Cells[1];
                    // The column was made writable above, so edit mode normally starts here. The
                    // ReadOnly change made further down for an empty group list happens after this
                    // point.
                    if (!gridGroupAdmin.CurrentCell.IsReadOnlyAmbient)
                    {
                        gridGroupAdmin.CurrentCell.EnterEdit();
                    }
                    gridGroupAdmin.InitializingNewDataRow += new Xceed.Grid.InitializingNewDataRowEventHandler(gridGroupAdmin_InitializingNewDataRow);
                    dataRowTemplate1.CellValueChanged += new EventHandler(dataRowTemplate1_CellValueChanged);
                }
                // Both fields are replaced even when the list is empty, so the DropDownSize
                // assignment near the end always has an object to set.
                comboEditor2 = new ComboBoxEditor();
                templateComboBox2 = new WinComboBox();
                if (ds.Tables[0].Rows.Count > 0)
                {
                    // One item is added per link row without removing repeats. A host linked to
                    // two groups therefore appears twice in the drop-down.
                    foreach (DataRow drRow in ds.Tables[0].Rows)
                    {
                        templateComboBox2.Items.Add(drRow["HostName"].ToString());
                    }

                    // With free text turned off, the editor only accepts values from the list.
                    templateComboBox2.AllowFreeText = false;
                    comboEditor2 = new Xceed.Grid.Editors.ComboBoxEditor(templateComboBox2);
                    colHostName.CellEditorManager = comboEditor2;
                }
                else
                {
                    // With no link rows, Host Name cannot be edited and no editor is attached to
                    // it. comboEditor2 stays the unattached default instance.
                    gridGroupAdmin.Columns["Host Name"].ReadOnly = true;
                }

                objclsGroupAdminData = new clsGroupAdminData();
                // ds is reused for the full host group list; the link data is no longer needed
                // after this point.
                ds = objclsGroupAdminData.GetHostGroupList();
                comboEditor = new ComboBoxEditor();
                templateComboBox = new WinComboBox();
                if (ds.Tables[0].Rows.Count > 0)
                {
                    // "None" is added first, and only when at least one group exists. For example,
                    // groups A and B give the choices None, A, B.
                    templateComboBox.Items.Add("None");
                    foreach (DataRow drRow in ds.Tables[0].Rows)
                    {
                        templateComboBox.Items.Add(drRow["HostGroupName"].ToString());
                    }
                    templateComboBox.AllowFreeText = false;
                    comboEditor = new Xceed.Grid.Editors.ComboBoxEditor(templateComboBox);
                    colHostGroupName.CellEditorManager = comboEditor;
                }
                else
                {
                    // With no host groups, Host Group Name becomes read-only and no drop-down is
                    // attached.
                    gridGroupAdmin.Columns["Host Group Name"].ReadOnly = true;
                }
                // The sizing calls run before the drop-down widths are read, so each drop-down
                // takes the width its column has after resizing.
                GridSizeCall();
                gridGroupAdmin_Resize(sender, e);
                // Columns[0] and Columns[1] are Host Name and Host Group Name in add order; each
                // drop-down list is 98 pixels tall.
                templateComboBox2.DropDownSize = new Size(gridGroupAdmin.Columns[0].Width, 98);
                templateComboBox.DropDownSize = new Size(gridGroupAdmin.Columns[1].Width, 98);
                System.Windows.Forms.Cursor.Current = Cursors.Default;
            }
            catch (Exception ex)
            {
                // Any failure in the method ends here, including failures from data access.
                // Because this path skips the Default cursor assignment above, that reset happens
                // only on success.
                MessageBoxEx.Show(this, ex.Message, "FENROTOR Group Admin", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
            }
        }

        /// <summary>
        /// Shows the host-to-group links without editing. It has no save prompt and no button
        /// handling, always uses the unfiltered list, and attaches no drop-down editors.
        /// strCurrentItem comes from the Name of the selected ribbon tab; if no tab is selected,
        /// the resulting exception lands in the catch below.
        /// </summary>
        private void HostAndHostGroupList()
        {
            try
            {
                System.Windows.Forms.Cursor.Current = Cursors.WaitCursor;
                strCurrentItem = ribbonControl1.SelectedRibbonTabItem.Name;

                GridVisible();
                Xceed.Grid.Column colHostName = new Xceed.Grid.Column("Host Name", typeof(String));
                colHostName.Width = 618;
                gridGroupAdmin.Columns.Add(colHostName);
                Xceed.Grid.Column colHostGroupName = new Xceed.Grid.Column("Host Group Name", typeof(String));
                colHostGroupName.Width = 618;
                gridGroupAdmin.Columns.Add(colHostGroupName);
                Xceed.Grid.Column colHostGroupNameHidden = new Xceed.Grid.Column("Host Group Name Hidden", typeof(String));
                colHostGroupNameHidden.Width = 618;
                gridGroupAdmin.Columns.Add(colHostGroupNameHidden);
                gridGroupAdmin.Columns["Host Name"].VisibleIndex = 0;
                gridGroupAdmin.Columns["Host Group Name"].VisibleIndex = 1;
                gridGroupAdmin.Columns["Host Group Name Hidden"].VisibleIndex = 2;
                // All three columns are read-only, so nothing in this view can be edited.
                gridGroupAdmin.Columns["Host Name"].ReadOnly = true;
                
                gridGroupAdmin.Columns["Host Group Name"].ReadOnly = true;
                gridGroupAdmin.Columns["Host Group Name Hidden"].ReadOnly = true;
                gridGroupAdmin.Columns["Host Group Name Hidden"].Visible = false;

                objclsGroupAdminData = new clsGroupAdminData();
                // Unlike HostAndGroupCommon, there is no filtered branch; the full list is always
                // loaded.
                DataSet ds = objclsGroupAdminData.GetUserNameHostGroupList();
                if (ds.Tables[0].Rows.Count > 0)
                {
                    gridGroupAdmin.InitializingNewDataRow -= new Xceed.Grid.InitializingNewDataRowEventHandler(gridGroupAdmin_InitializingNewDataRow);
                    dataRowTemplate1.CellValueChanged -= new EventHandler(dataRowTemplate1_CellValueChanged);
                    // The same fill pattern as the editable view, with the same precondition that
                    // the grid starts with no data rows.
                    for (int i = 0; i < ds.Tables[0].Rows.Count; i++)
                    {
                        gridGroupAdmin.BeginInit();
                        this.gridGroupAdmin.DataRows.AddNew();
                        this.gridGroupAdmin.DataRows[i].BeginEdit();
                        this.gridGroupAdmin.DataRows[i].Cells["Host Name"].Value = ds.Tables[0].Rows[i]["HostName"].ToString();
                        this.gridGroupAdmin.DataRows[i].Cells["Host Group Name"].Value = ds.Tables[0].Rows[i]["HostGroupName"].ToString();
                        this.gridGroupAdmin.DataRows[i].Cells["Host Group Name Hidden"].Value = ds.Tables[0].Rows[i]["HostGroupName"].ToString();
                        this.gridGroupAdmin.DataRows[i].EndEdit();
                        gridGroupAdmin.EndInit();
                    }
                    //Start off on the second cell
                    gridGroupAdmin.CurrentCell = this.gridGroupAdmin.DataRows[this.gridGroupAdmin.DataRows.Count - 1].Cells[1];
                    // Host Group Name is read-only here, so the ambient read-only state normally
                    // keeps EnterEdit from running.
                    if (!gridGroupAdmin.CurrentCell.IsReadOnlyAmbient)
                    {
                        gridGroupAdmin.CurrentCell.EnterEdit();
                    }
                    gridGroupAdmin.InitializingNewDataRow += new Xceed.Grid.InitializingNewDataRowEventHandler(gridGroupAdmin_InitializingNewDataRow);
                    dataRowTemplate1.CellValueChanged += new EventHandler(dataRowTemplate1_CellValueChanged);
                }
                GridSizeCall();
                // The resize handler is called directly with null sender and args, since there is
                // no triggering event here.
                gridGroupAdmin_Resize(null, null);
                //Remove the footer if visible
                gridGroupAdmin.FooterRows.Clear();
            }
            catch (Exception ex)
            {
                MessageBoxEx.Show(this, ex.Message, "FENROTOR Group Admin", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
            }
        }

        /// <summary>
        /// Builds the feature wildcard view: each row maps a wildcard to an application group
        /// picked from a drop-down. It has the same save-prompt rule as HostAndGroupCommon.
        /// strCurrentItem comes from the button's Text rather than its Tag.
        /// </summary>
        private void btnWildCardFeature_Click(object sender, EventArgs e)
        {
            try
            {
                if (e != null)
                {
                    if (sender.ToString() != "Read from Options File")
                    {
                        // This is the same rule as the host view. Only a ButtonX labelled Delete,
                        // a sender reading "Read from Options File", or a null e skips
                        // DoYouWantToSave.
                        if (sender.ToString() != "DevComponents.DotNetBar.ButtonX" | (sender.ToString() == "DevComponents.DotNetBar.ButtonX" && (sender as ButtonX).Text != "Delete"))
                        {
                            DoYouWantToSave(sender, e);
                        }
                    }
                }
                try
                {
                    System.Windows.Forms.Cursor.Current = Cursors.WaitCursor;
                    // A non-ButtonItem sender throws here and is swallowed, leaving strCurrentItem
                    // unchanged.
                    ButtonItem btnClicked = (ButtonItem)sender;
                    strCurrentItem = btnClicked.Text;
                    UncheckAllButtons();
                    btnClicked.Checked = true;
                }
                catch
                {
                }
                GridVisible();
                // No value is ever written to Item Type, so every row shows the NullText "Feature"
                // in this column.
                Xceed.Grid.Column colItemType = new Xceed.Grid.Column("Item Type", typeof(String));
                colItemType.Width = 412;
                colItemType.NullText = "Feature";
                gridGroupAdmin.Columns.Add(colItemType);
                Xceed.Grid.Column colWildcard = new Xceed.Grid.Column("Wildcard", typeof(String));
                colWildcard.Width = 412;
                gridGroupAdmin.Columns.Add(colWildcard);
                // Hidden twins are 1 wide and also made invisible below; they hold the wildcard
                // and group as loaded.
                Xceed.Grid.Column colWildcardHidden = new Xceed.Grid.Column("Wildcard Hidden", typeof(String));
                colWildcardHidden.Width = 1;
                gridGroupAdmin.Columns.Add(colWildcardHidden);
                Xceed.Grid.Column colItemGroup = new Xceed.Grid.Column("Item Group", typeof(String));
                colItemGroup.Width = 412;
                gridGroupAdmin.Columns.Add(colItemGroup);
                Xceed.Grid.Column colItemGroupHidden = new Xceed.Grid.Column("Item Group Hidden", typeof(String));
                colItemGroupHidden.Width = 1;
                gridGroupAdmin.Columns.Add(colItemGroupHidden);
                        
                // The hidden columns are given the last two visible indexes, even though Wildcard
                // Hidden was added third.
                gridGroupAdmin.Columns["Item Type"].VisibleIndex = 0;
                gridGroupAdmin.Columns["Wildcard"].VisibleIndex = 1;
                gridGroupAdmin.Columns["Item Group"].VisibleIndex = 2;
                gridGroupAdmin.Columns["Item Group Hidden"].VisibleIndex = 3;
                gridGroupAdmin.Columns["Wildcard Hidden"].VisibleIndex = 4;

                // Only Wildcard and Item Group can be edited; Item Type is fixed by its NullText.
                gridGroupAdmin.Columns["Item Type"].ReadOnly = true;
                
                gridGroupAdmin.Columns["Wildcard"].ReadOnly = false;
                gridGroupAdmin.Columns["Item Group"].ReadOnly = false;
                gridGroupAdmin.Columns["Item Group Hidden"].ReadOnly = true;
                gridGroupAdmin.Columns["Item Group Hidden"].Visible = false;
                gridGroupAdmin.Columns["Wildcard Hidden"].Visible = false;

                objclsGroupAdminData = new clsGroupAdminData();
                // Only feature wildcards are requested; the server view passes "Server" instead.
                DataSet ds = objclsGroupAdminData.GetWildcardList("Feature");
                if (ds.Tables[0].Rows.Count > 0)
                {
                    gridGroupAdmin.InitializingNewDataRow -= new Xceed.Grid.InitializingNewDataRowEventHandler(gridGroupAdmin_InitializingNewDataRow);
                    dataRowTemplate1.CellValueChanged -= new EventHandler(dataRowTemplate1_CellValueChanged);
                    for (int i = 0; i < ds.Tables[0].Rows.Count; i++)
                    {
                        gridGroupAdmin.BeginInit();
                        this.gridGroupAdmin.DataRows.AddNew();
                        this.gridGroupAdmin.DataRows[i].BeginEdit();
                        // The wildcard and item group are each copied into both the visible and
                        // the hidden cell, so both start equal.
                        this.gridGroupAdmin.DataRows[i].Cells["Wildcard"].Value = ds.Tables[0].Rows[i]["Wildcard"].ToString();
                        this.gridGroupAdmin.DataRows[i].Cells["Wildcard Hidden"].Value = ds.Tables[0].Rows[i]["Wildcard"].ToString();
                        this.gridGroupAdmin.DataRows[i].Cells["Item Group"].Value = ds.Tables[0].Rows[i]["ItemGroup"].ToString();
                        this.gridGroupAdmin.DataRows[i].Cells["Item Group Hidden"].Value = ds.Tables[0].Rows[i]["ItemGroup"].ToString();
                        this.gridGroupAdmin.DataRows[i].EndEdit();
                        gridGroupAdmin.EndInit();
                    }
                    //Start off on the second cell
                    gridGroupAdmin.CurrentCell = this.gridGroupAdmin.DataRows[this.gridGroupAdmin.DataRows.Count - 1].Cells[1];
                    if (!gridGroupAdmin.CurrentCell.IsReadOnlyAmbient)
                    {
                        gridGroupAdmin.CurrentCell.EnterEdit();
                    }
                    gridGroupAdmin.InitializingNewDataRow += new Xceed.Grid.InitializingNewDataRowEventHandler(gridGroupAdmin_InitializingNewDataRow);
                    dataRowTemplate1.CellValueChanged += new EventHandler(dataRowTemplate1_CellValueChanged);
                }
                objclsGroupAdminData = new clsGroupAdminData();
                // The drop-down choices come from the application group list, and unlike the host
                // group drop-down, no "None" entry is added.
                ds = objclsGroupAdminData.GetAppGroupList();
                comboEditor = new ComboBoxEditor();
                templateComboBox = new WinComboBox();
                if (ds.Tables[0].Rows.Count > 0)
                {
                    foreach (DataRow drRow in ds.Tables[0].Rows)
                    {
                        templateComboBox.Items.Add(drRow["AppGroupName"].ToString());
                    }
                    templateComboBox.AllowFreeText = false;
                    comboEditor = new Xceed.Grid.Editors.ComboBoxEditor(templateComboBox);
                    colItemGroup.CellEditorManager = comboEditor;
                }
                else
                {
                    // With no application groups, Item Group becomes read-only and keeps no
                    // editor.
                    gridGroupAdmin.Columns["Item Group"].ReadOnly = true;
                }
                GridSizeCall();
                gridGroupAdmin_Resize(sender, e);
                // The drop-down width follows Columns[1], which is the Wildcard column in add
                // order, and the list height is 98.
                templateComboBox.DropDownSize = new Size(gridGroupAdmin.Columns[1].Width, 98);
                System.Windows.Forms.Cursor.Current = Cursors.Default;
            }
            catch (Exception ex)
            {
                string strMsg = string.Empty;
                // Only an exact match of this message text is replaced with the missing-table
                // message. Any other message, including a differently worded one, is shown
                // unchanged.
                if (ex.Message == "Invalid object name 'tblWildcard'.")
                {
                    strMsg = "'tblWildcard'- Table not found in Data base.";
                }
                else
                {
                    strMsg = ex.Message;
                }
                MessageBoxEx.Show(this, strMsg, "FENROTOR Group Admin", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
            }
        }

        /// <summary>
        /// The server counterpart of the feature wildcard view, with the same column layout, fill
        /// pattern and error handling. It differs in showing "Server" as the item type, loading
        /// GetWildcardList("Server"), and offering server groups in the Item Group drop-down.
        /// </summary>
        private void btnWildCardServer_Click(object sender, EventArgs e)
        {
            try
            {
                if (e != null)
                {
                    if (sender.ToString() != "Read from Options File")
                    {
                        if (sender.ToString() != "DevComponents.DotNetBar.ButtonX" | (sender.ToString() == "DevComponents.DotNetBar.ButtonX" && (sender as ButtonX).Text != "Delete"))
                        {
                            DoYouWantToSave(sender, e);
                        }
                    }
                }
                try
                {
                    System.Windows.Forms.Cursor.Current = Cursors.WaitCursor;
                    ButtonItem btnClicked = (ButtonItem)sender;
                    // As in the feature view, the button's Text rather than its Tag becomes
                    // strCurrentItem.
                    strCurrentItem = btnClicked.Text;
                    UncheckAllButtons();
                    btnClicked.Checked = true;
                }
                catch
                {
                }
                GridVisible();
                Xceed.Grid.Column colItemType = new Xceed.Grid.Column("Item Type", typeof(String));
                colItemType.Width = 412;
                // As in the feature view, Item Type is never written, so every row shows "Server".
                colItemType.NullText = "Server";
                gridGroupAdmin.Columns.Add(colItemType);
                Xceed.Grid.Column colWildcard = new Xceed.Grid.Column("Wildcard", typeof(String));
                colWildcard.Width = 412;
                gridGroupAdmin.Columns.Add(colWildcard);
                Xceed.Grid.Column colWildcardHidden = new Xceed.Grid.Column("Wildcard Hidden", typeof(String));
                colWildcardHidden.Width = 1;
                gridGroupAdmin.Columns.Add(colWildcardHidden);
                Xceed.Grid.Column colItemGroup = new Xceed.Grid.Column("Item Group", typeof(String));
                colItemGroup.Width = 412;
                gridGroupAdmin.Columns.Add(colItemGroup);
                Xceed.Grid.Column colItemGroupHidden = new Xceed.Grid.Column("Item Group Hidden", typeof(String));
                colItemGroupHidden.Width = 1;
                gridGroupAdmin.Columns.Add(colItemGroupHidden);

                gridGroupAdmin.Columns["Item Type"].VisibleIndex = 0;
                gridGroupAdmin.Columns["Wildcard"].VisibleIndex = 1;
                gridGroupAdmin.Columns["Item Group"].VisibleIndex = 2;
                gridGroupAdmin.Columns["Item Group Hidden"].VisibleIndex = 3;
                gridGroupAdmin.Columns["Wildcard Hidden"].VisibleIndex = 4;
                gridGroupAdmin.Columns["Item Type"].ReadOnly = true;
                
                gridGroupAdmin.Columns["Wildcard"].ReadOnly = false;
                gridGroupAdmin.Columns["Item Group"].ReadOnly = false;
                gridGroupAdmin.Columns["Item Group Hidden"].ReadOnly = true;
                gridGroupAdmin.Columns["Item Group Hidden"].Visible = false;
                gridGroupAdmin.Columns["Wildcard Hidden"].Visible = false;

                objclsGroupAdminData = new clsGroupAdminData();
                // Only server wildcards are loaded; the rows fill the same Wildcard and Item Group
                // column pairs.
                DataSet ds = objclsGroupAdminData.GetWildcardList("Server");
                if (ds.Tables[0].Rows.Count > 0)
                {
                    gridGroupAdmin.InitializingNewDataRow -= new Xceed.Grid.InitializingNewDataRowEventHandler(gridGroupAdmin_InitializingNewDataRow);
                    dataRowTemplate1.CellValueChanged -= new EventHandler(dataRowTemplate1_CellValueChanged);
                    // This fill also assumes the grid had no data rows beforehand, since row i is
                    // written after each AddNew.
                    for (int i = 0; i < ds.Tables[0].Rows.Count; i++)
                    {
                        gridGroupAdmin.BeginInit();
                        this.gridGroupAdmin.DataRows.AddNew();
                        this.gridGroupAdmin.DataRows[i].BeginEdit();
                        this.gridGroupAdmin.DataRows[i].Cells["Wildcard"].Value = ds.Tables[0].Rows[i]["Wildcard"].ToString();
                        this.gridGroupAdmin.DataRows[i].Cells["Wildcard Hidden"].Value = ds.Tables[0].Rows[i]["Wildcard"].ToString();
                        this.gridGroupAdmin.DataRows[i].Cells["Item Group"].Value = ds.Tables[0].Rows[i]["ItemGroup"].ToString();
                        this.gridGroupAdmin.DataRows[i].Cells["Item Group Hidden"].Value = ds.Tables[0].Rows[i]["ItemGroup"].ToString();
                        this.gridGroupAdmin.DataRows[i].EndEdit();
                        gridGroupAdmin.EndInit();
                    }
                    //Start off on the second cell
                    gridGroupAdmin.CurrentCell = this.gridGroupAdmin.DataRows[this.gridGroupAdmin.DataRows.Count - 1].Cells[1];
                    if (!gridGroupAdmin.CurrentCell.IsReadOnlyAmbient)
                    {
                        gridGroupAdmin.CurrentCell.EnterEdit();
                    }
                    gridGroupAdmin.InitializingNewDataRow += new Xceed.Grid.InitializingNewDataRowEventHandler(gridGroupAdmin_InitializingNewDataRow);
                    dataRowTemplate1.CellValueChanged += new EventHandler(dataRowTemplate1_CellValueChanged);
                }
                objclsGroupAdminData = new clsGroupAdminData();
                // Server group names fill the drop-down, one item per row, with no "None" entry.
                ds = objclsGroupAdminData.GetServerGroupList();
                comboEditor = new ComboBoxEditor();
                templateComboBox = new WinComboBox();
                if (ds.Tables[0].Rows.Count > 0)
                {
                    foreach (DataRow drRow in ds.Tables[0].Rows)
                    {
                        templateComboBox.Items.Add(drRow["ServerGroupName"].ToString());
                    }
                    templateComboBox.AllowFreeText = false;
                    comboEditor = new Xceed.Grid.Editors.ComboBoxEditor(templateComboBox);
                    colItemGroup.CellEditorManager = comboEditor;
                }
                else
                {
                    // With no server groups, Item Group cannot be edited.
                    gridGroupAdmin.Columns["Item Group"].ReadOnly = true;
                }
                GridSizeCall();
                gridGroupAdmin_Resize(sender, e);
                templateComboBox.DropDownSize = new Size(gridGroupAdmin.Columns[1].Width, 98);
                System.Windows.Forms.Cursor.Current = Cursors.Default;
            }
            catch (Exception ex)
            {
                string strMsg = string.Empty;
                // A missing wildcard table is reported with the same replaced message as in the
                // feature view.
                if (ex.Message == "Invalid object name 'tblWildcard'.")
                {
                    strMsg = "'tblWildcard'- Table not found in Data base.";
                }
                else
                {
                    strMsg = ex.Message;
                }
                MessageBoxEx.Show(this, strMsg, "FENROTOR Group Admin", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
            }
        }
    }
}
