using System;
using System.IO;
using System.Windows.Forms;
using System.ComponentModel;
using System.Data;
using System.Data.Sql;
using System.Data.SqlClient;
using System.Drawing;
using Xceed.Grid;
using Xceed.Grid.Editors;
using Microsoft.Win32;
using Xceed.Editors;
using DevComponents.DotNetBar;
using DevComponents.Editors;
using DevComponents.AdvTree;
using DevComponents.DotNetBar.Controls;
using System.Resources;


namespace Group_Administrator
{
    /// <summary>
    /// Summary description for frmGroupAdmin.
    /// </summary>
    public partial class frmGroupAdmin : DevComponents.DotNetBar.Office2007RibbonForm
    {
        #region User and Host Group Common

        private void UserAndGroupCommon(object sender, System.EventArgs e, bool bFiltered)
        {
            try
            {
                // No save prompt when no event args are passed or when the sender's string form is
                // "Read from Options File". Any other caller gets the check below.
                if (e != null && sender.ToString() != "Read from Options File")
                {
                    // Every sender except a ButtonX whose Text is "Delete" gets the save prompt.
                    // The cast to ButtonX on the right only runs when the sender's string form is
                    // the ButtonX type name, so the Text check reads a real button.
                    if (sender.ToString() != "DevComponents.DotNetBar.ButtonX" | (sender.ToString() == "DevComponents.DotNetBar.ButtonX" && (sender as ButtonX).Text != "Delete"))
                    {
                        DoYouWantToSave(sender, e);
                    }
                }

                // Show the wait cursor while loading
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
                // The sender may not be a ButtonItem. The cast then throws and the empty catch
                // swallows it, so strCurrentItem and the checked buttons stay as they were and
                // loading still goes on.
                try
                {
                    // What called this function
                    ButtonItem objButton = (ButtonItem)sender;
                    // Figure out which item button the User tries to selects
                    strCurrentItem = objButton.Tag.ToString();
                    // Uncheck all buttons
                    UncheckAllButtons();
                    // Check the selected button the user choose to show as selected
                    objButton.Checked = true;
                }
                catch { }


                // Hide Editing Buttons
                GridVisible();

                // Disable the delete and read from option file buttons
                btnDelete.Enabled = false;
                // Delete is hidden as well as disabled for this view.
                btnDelete.Visible = false;
                btnUserReadFromOptionFile.Enabled = false;

                // Remove the footer when changing columns
                gridGroupAdmin.FooterRows.Clear();


                // Add column #0 to hold the Username
                Column colUserName = new Column("User Name", typeof(string)); // Column name is "User Name" and the data type expected is a string.
                // All three columns get the same width, including the hidden one.
                colUserName.Width = 618;
                gridGroupAdmin.Columns.Add(colUserName);

                // Add column #1 to hold the Group Name
                Column colUserGroupName = new Column("User Group Name", typeof(string));
                colUserGroupName.Width = 618;
                gridGroupAdmin.Columns.Add(colUserGroupName);

                // UserGroup Set hidden
                Column colUserGroupNameHidden = new Column("User Group Name Hidden", typeof(string));
                colUserGroupNameHidden.Width = 618;
                gridGroupAdmin.Columns.Add(colUserGroupNameHidden);


                // Move the show order of the columns
                gridGroupAdmin.Columns["User Name"].VisibleIndex = 0;
                gridGroupAdmin.Columns["User Group Name"].VisibleIndex = 1;
                gridGroupAdmin.Columns["User Group Name Hidden"].VisibleIndex = 2;

                gridGroupAdmin.Columns["User Name"].ReadOnly = false;
                gridGroupAdmin.Columns["User Group Name"].ReadOnly = false;
                // The hidden column holds the group name exactly as loaded. The visible copy can
                // be edited, but this one cannot be edited and cannot be seen.
                gridGroupAdmin.Columns["User Group Name Hidden"].ReadOnly = true;

                // Hide the colUserGroupNameHidden to set a column to store and hide the Groupname
                gridGroupAdmin.Columns["User Group Name Hidden"].Visible = false;

                // Set the grid style for the Group Admin program
                GroupAdminGridStyle();

                // Populate the username and groupname to the list or user's group information
                objclsGroupAdminData = new clsGroupAdminData();
                // ds is assigned on both branches, so it is never unset when checked below.
                DataSet ds;
                if (bFiltered)
                {
                    // The filtered query is used only when bFiltered is true. The rest of the
                    // build is the same either way.
                    ds = objclsGroupAdminData.GetUserNameGroupListFiltered();
                }
                else
                {
                    ds = objclsGroupAdminData.GetUserNameGroupList();
                }
                // With no rows, the current cell is not set at all. Indexing DataRows.Count - 1 on
                // an empty grid would be out of range.
                if (ds.Tables[0].Rows.Count > 0)
                {
                    // Remove the new row function to Cell value changed, so we can populate
                    gridGroupAdmin.InitializingNewDataRow -= new Xceed.Grid.InitializingNewDataRowEventHandler(gridGroupAdmin_InitializingNewDataRow);
                    // Remove the cell value changed handler while populating
                    dataRowTemplate1.CellValueChanged -= new EventHandler(dataRowTemplate1_CellValueChanged);
                    // DataRows[i] reaches the row just added only while the grid starts this loop
                    // with no data rows. Any row already present would shift every index by one.
                    for (int i = 0; i < ds.Tables[0].Rows.Count; i++)
                    {
                        // Add the data to the grid - AddNew
                        gridGroupAdmin.BeginInit();
                        // AddNew is followed by BeginEdit/EndEdit on the same row, all inside one
                        // BeginInit/EndInit pair per row.
                        gridGroupAdmin.DataRows.AddNew();
                        gridGroupAdmin.DataRows[i].BeginEdit();
                        // Add and populate the Username
                        gridGroupAdmin.DataRows[i].Cells["User Name"].Value = ds.Tables[0].Rows[i]["UserName"].ToString();
                        // Add and populate the groupname
                        gridGroupAdmin.DataRows[i].Cells["User Group Name"].Value = ds.Tables[0].Rows[i]["GroupName"].ToString();
                        // Add and populate the groupname hidden column
                        gridGroupAdmin.DataRows[i].Cells["User Group Name Hidden"].Value = ds.Tables[0].Rows[i]["GroupName"].ToString();
                        gridGroupAdmin.DataRows[i].EndEdit();
                        gridGroupAdmin.EndInit();
                    }

                    // Always put the next editing data row to be editable
                    gridGroupAdmin.CurrentCell = gridGroupAdmin.DataRows[(gridGroupAdmin.DataRows.Count - 1)].Cells[1];
                    // IsReadOnlyAmbient also reflects read-only settings above the cell, such as
                    // those on its column.
                    if (gridGroupAdmin.CurrentCell.IsReadOnlyAmbient == false)
                        gridGroupAdmin.CurrentCell.EnterEdit();

                    // Add an event for when a new data row is put on the screen
                    gridGroupAdmin.InitializingNewDataRow += new Xceed.Grid.InitializingNewDataRowEventHandler(gridGroupAdmin_InitializingNewDataRow);
                    // Add an event handler to handle the cell value as it changes on the screen
                    dataRowTemplate1.CellValueChanged += new EventHandler(dataRowTemplate1_CellValueChanged);
                }

                // Put a new drop down in for the Usernames
                comboEditor2 = new ComboBoxEditor();
                // The combo box is created even when there are no rows, so that the DropDownSize
                // assignment further down always has an object.
                templateComboBox2 = new WinComboBox();
                // Bring in the UserNames from the user list
                if (ds.Tables[0].Rows.Count > 0)
                {
                    // The name list comes from the same user/group rows, one item per row. A user
                    // in several groups is therefore listed several times.
                    foreach (System.Data.DataRow drRow in ds.Tables[0].Rows)
                    {
                        templateComboBox2.Items.Add(new object[] { drRow["UserName"].ToString() });
                    }

                    // Add combobox to the grid
                    templateComboBox2.AllowFreeText = false;
                    comboEditor2 = new ComboBoxEditor(templateComboBox2);
                    colUserName.CellEditorManager = comboEditor2;
                }
                else
                {
                    // Make this column readonly
                    gridGroupAdmin.Columns["User Name"].ReadOnly = true;
                }


                // Get the UserGroup List from the db
                objclsGroupAdminData = new clsGroupAdminData();
                // ds is reused here for the group query. The user rows are no longer needed after
                // the name list is built.
                ds = objclsGroupAdminData.GetUserGroupList();

                // Put a new drop down in for the Group Name
                comboEditor = new ComboBoxEditor();
                templateComboBox = new WinComboBox();
                if (ds.Tables[0].Rows.Count > 0)
                {
                    // Add a None selection to the groups
                    templateComboBox.Items.Add(new object[] { "None" });

                    foreach (System.Data.DataRow drRow in ds.Tables[0].Rows)
                    {
                        templateComboBox.Items.Add(new object[] { drRow["GroupName"].ToString() });
                    }

                    // Add combobox to the grid
                    templateComboBox.AllowFreeText = false;
                    // When the group query is empty, no editor is attached and the column becomes
                    // read-only below.
                    comboEditor = new ComboBoxEditor(templateComboBox);
                    colUserGroupName.CellEditorManager = comboEditor;
                }
                else
                {
                    // Make this column readonly
                    gridGroupAdmin.Columns["User Group Name"].ReadOnly = true;
                }


                // Grid Size and Location
                GridSizeCall();
                // Set grid size
                gridGroupAdmin_Resize(sender, e);
                // Reset the dropdown size for the comboboxes in the grid
                templateComboBox2.DropDownSize = new System.Drawing.Size(gridGroupAdmin.Columns[0].Width, 98);
                templateComboBox.DropDownSize = new System.Drawing.Size(gridGroupAdmin.Columns[1].Width, 98);
                // Reset the cursor back to the desktop cursor
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
            }
            catch (Exception er)
            {
                // Any failure during the build is shown as a message box, and the method returns
                // without rethrowing.
                DevComponents.DotNetBar.MessageBoxEx.Show(this, er.Message, "FENROTOR Group Admin", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
            }
        }

        /// <summary>
        /// This is a view-only version of the user/group grid. It prompts for no save and takes the
        /// current item from the selected ribbon tab name. It always loads the unfiltered list,
        /// adds no drop-downs and makes every column read-only.
        /// </summary>
        private void UserAndUserGroupList()
        {
            try
            {
                // Show the wait cursor while loading
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;


                // Figure out which item button the User tries to selects
                strCurrentItem = ribbonControl1.SelectedRibbonTabItem.Name;

                // Hide Editing Buttons
                GridVisible();

                // Add column #0 to hold the Username
                Column colUserName = new Column("User Name", typeof(string)); // Column name is "User Name" and the data type expected is a string.
                colUserName.Width = 618;
                gridGroupAdmin.Columns.Add(colUserName);

                // Add column #1 to hold the Group Name
                Column colUserGroupName = new Column("User Group Name", typeof(string));
                colUserGroupName.Width = 618;
                gridGroupAdmin.Columns.Add(colUserGroupName);

                // UserGroup Set hidden
                Column colUserGroupNameHidden = new Column("User Group Name Hidden", typeof(string));
                colUserGroupNameHidden.Width = 618;
                gridGroupAdmin.Columns.Add(colUserGroupNameHidden);


                // Move the show order of the columns
                gridGroupAdmin.Columns["User Name"].VisibleIndex = 0;
                gridGroupAdmin.Columns["User Group Name"].VisibleIndex = 1;
                gridGroupAdmin.Columns["User Group Name Hidden"].VisibleIndex = 2;

                // With all columns read-only, the EnterEdit call after loading does not enter edit
                // mode.
                gridGroupAdmin.Columns["User Name"].ReadOnly = true;
                gridGroupAdmin.Columns["User Group Name"].ReadOnly = true;
                gridGroupAdmin.Columns["User Group Name Hidden"].ReadOnly = true;

                // Hide the colUserGroupNameHidden to set a column to store and hide the Groupname
                gridGroupAdmin.Columns["User Group Name Hidden"].Visible = false;

                // Set the grid style for the Group Admin program
                GroupAdminGridStyle();

                // Populate the username and groupname to the list or user's group information
                objclsGroupAdminData = new clsGroupAdminData();
                DataSet ds = objclsGroupAdminData.GetUserNameGroupList();
                if (ds.Tables[0].Rows.Count > 0)
                {
                    // Remove the new row function to Cell value changed, so we can populate
                    gridGroupAdmin.InitializingNewDataRow -= new Xceed.Grid.InitializingNewDataRowEventHandler(gridGroupAdmin_InitializingNewDataRow);
                    // Remove the cell value changed handler while populating
                    dataRowTemplate1.CellValueChanged -= new EventHandler(dataRowTemplate1_CellValueChanged);
                    // The same rule applies as in UserAndGroupCommon: DataRows[i] must be the row
                    // just added.
                    for (int i = 0; i < ds.Tables[0].Rows.Count; i++)
                    {
                        // Add the data to the grid - AddNew
                        gridGroupAdmin.BeginInit();
                        gridGroupAdmin.DataRows.AddNew();
                        gridGroupAdmin.DataRows[i].BeginEdit();
                        // Add and populate the Username
                        gridGroupAdmin.DataRows[i].Cells["User Name"].Value = ds.Tables[0].Rows[i]["UserName"].ToString();
                        // Add and populate the groupname
                        gridGroupAdmin.DataRows[i].Cells["User Group Name"].Value = ds.Tables[0].Rows[i]["GroupName"].ToString();
                        // Add and populate the groupname hidden column
                        gridGroupAdmin.DataRows[i].Cells["User Group Name Hidden"].Value = ds.Tables[0].Rows[i]["GroupName"].ToString();
                        gridGroupAdmin.DataRows[i].EndEdit();
                        gridGroupAdmin.EndInit();
                    }

                    // Always put the next editing data row to be editable
                    gridGroupAdmin.CurrentCell = gridGroupAdmin.DataRows[(gridGroupAdmin.DataRows.Count - 1)].Cells[1];
                    if (gridGroupAdmin.CurrentCell.IsReadOnlyAmbient == false)
                        gridGroupAdmin.CurrentCell.EnterEdit();

                    // Add an event for when a new data row is put on the screen
                    gridGroupAdmin.InitializingNewDataRow += new Xceed.Grid.InitializingNewDataRowEventHandler(gridGroupAdmin_InitializingNewDataRow);
                    // Add an event handler to handle the cell value as it changes on the screen
                    dataRowTemplate1.CellValueChanged += new EventHandler(dataRowTemplate1_CellValueChanged);
                }


                // Grid Size and Location
                GridSizeCall();

                // Set grid size
                gridGroupAdmin_Resize(null, null);

                // Remove the footer if it was added
                gridGroupAdmin.FooterRows.Clear();


            }
            catch (Exception er)
            {
                DevComponents.DotNetBar.MessageBoxEx.Show(this, er.Message, "FENROTOR Group Admin", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
            }
        }
        #endregion User and Host Group Common

        #region Populate Host and Group

        /// <summary>
        /// The current item comes from the button Text here, while UserAndGroupCommon uses the Tag.
        /// </summary>
        private void btnHost_Click(object sender, System.EventArgs e)
        {
            try
            {
                if (e != null && sender.ToString() != "Read from Options File")
                {
                    if (sender.ToString() != "DevComponents.DotNetBar.ButtonX" | (sender.ToString() == "DevComponents.DotNetBar.ButtonX" && (sender as ButtonX).Text != "Delete"))
                    {
                        DoYouWantToSave(sender, e);
                    }
                }

                // Show the wait cursor while loading
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
                try
                {
                    // What called this function
                    ButtonItem objButton = (ButtonItem)sender;
                    // Figure out which item button the User tries to selects
                    strCurrentItem = objButton.Text;
                    // Uncheck all buttons
                    UncheckAllButtons();
                    // Check the selected button the user choose to show as selected
                    objButton.Checked = true;
                }
                catch { }

                // Hide Editing Buttons
                GridVisible();

                // Enable the read from option file button
                btnHostReadFromOptionFile.Enabled = true;

                // Create a column to hold the Host DNS name
                Column colHostName = new Column("Host Name", typeof(string));
                colHostName.Width = 400;
                gridGroupAdmin.Columns.Add(colHostName);

                // Create a column to hold the Host Desription1
                Column colHostDesc1 = new Column("Host Description1", typeof(string));
                colHostDesc1.Width = 400;
                gridGroupAdmin.Columns.Add(colHostDesc1);

                // Create a column to hold the Host Description2
                Column colHostDesc2 = new Column("Host Description2", typeof(string));
                colHostDesc2.Width = 400;
                gridGroupAdmin.Columns.Add(colHostDesc2);

                // Create a column to hold the Host IPv4 address
                Column colHostIPv4 = new Column("Host IPv4", typeof(string));
                colHostIPv4.Width = 400;
                gridGroupAdmin.Columns.Add(colHostIPv4);

                // Create a column to hold the Host IPv6 address
                Column colHostIPv6 = new Column("Host IPv6", typeof(string));
                colHostIPv6.Width = 400;
                gridGroupAdmin.Columns.Add(colHostIPv6);

                // Create a hidden column to hold the original Host Name
                Column colHostNameHidden = new Column("Host Name Hidden", typeof(string));
                // Each hidden column is one pixel wide and also set invisible below. Each keeps
                // the name or address as loaded next to its editable copy.
                colHostNameHidden.Width = 1;
                gridGroupAdmin.Columns.Add(colHostNameHidden);

                // Create a hidden column to hold the original Host IPv4 address
                Column colHostIPv4Hidden = new Column("Host IPv4 Hidden", typeof(string));
                colHostIPv4Hidden.Width = 1;
                gridGroupAdmin.Columns.Add(colHostIPv4Hidden);

                // Create a hidden column to hold the original Host IPv6 address
                Column colHostIPv6Hidden = new Column("Host IPv6 Hidden", typeof(string));
                colHostIPv6Hidden.Width = 1;
                gridGroupAdmin.Columns.Add(colHostIPv6Hidden);

                // Move the show order of the columns
                gridGroupAdmin.Columns["Host Name"].VisibleIndex = 0;
                gridGroupAdmin.Columns["Host Description1"].VisibleIndex = 1;
                gridGroupAdmin.Columns["Host Description2"].VisibleIndex = 2;
                gridGroupAdmin.Columns["Host IPv4"].VisibleIndex = 3;
                gridGroupAdmin.Columns["Host IPv6"].VisibleIndex = 4;
                gridGroupAdmin.Columns["Host Name Hidden"].VisibleIndex = 5;
                gridGroupAdmin.Columns["Host IPv4 Hidden"].VisibleIndex = 6;
                gridGroupAdmin.Columns["Host IPv6 Hidden"].VisibleIndex = 7;

                // Columns Editable
                gridGroupAdmin.Columns["Host Name"].ReadOnly = false;
                gridGroupAdmin.Columns["Host Description1"].ReadOnly = false;
                gridGroupAdmin.Columns["Host Description2"].ReadOnly = false;
                gridGroupAdmin.Columns["Host IPv4"].ReadOnly = false;
                gridGroupAdmin.Columns["Host IPv6"].ReadOnly = false;
                gridGroupAdmin.Columns["Host Name Hidden"].ReadOnly = true;
                gridGroupAdmin.Columns["Host Name Hidden"].Visible = false;
                gridGroupAdmin.Columns["Host IPv4 Hidden"].ReadOnly = true;
                gridGroupAdmin.Columns["Host IPv4 Hidden"].Visible = false;
                gridGroupAdmin.Columns["Host IPv6 Hidden"].ReadOnly = true;
                gridGroupAdmin.Columns["Host IPv6 Hidden"].Visible = false;

                objclsGroupAdminData = new clsGroupAdminData();
                //Fill the dataset with the database table. 
                DataSet ds = objclsGroupAdminData.GetHostList();
                if (ds.Tables[0].Rows.Count > 0)
                {
                    // Remove the new row function to Cell value changed, so we can populate
                    gridGroupAdmin.InitializingNewDataRow -= new Xceed.Grid.InitializingNewDataRowEventHandler(gridGroupAdmin_InitializingNewDataRow);
                    // Remove the cell value changed handler while populating
                    dataRowTemplate1.CellValueChanged -= new EventHandler(dataRowTemplate1_CellValueChanged);
                    // DataRows[i] addresses the row just added only while the grid has no rows
                    // before the loop.
                    for (int i = 0; i < ds.Tables[0].Rows.Count; i++)
                    {
                        // Add the data to the grid - AddNew
                        gridGroupAdmin.BeginInit();
                        gridGroupAdmin.DataRows.AddNew();
                        gridGroupAdmin.DataRows[i].BeginEdit();

                        // Add HostName
                        gridGroupAdmin.DataRows[i].Cells["Host Name"].Value = ds.Tables[0].Rows[i]["HostName"].ToString();
                        // The name and both addresses are written twice, once to the editable cell
                        // and once to its hidden copy. The two descriptions have no hidden copy.
                        gridGroupAdmin.DataRows[i].Cells["Host Name Hidden"].Value = ds.Tables[0].Rows[i]["HostName"].ToString();

                        // Add HostDescription1
                        gridGroupAdmin.DataRows[i].Cells["Host Description1"].Value = ds.Tables[0].Rows[i]["HostDescription1"].ToString();

                        // Add HostDescription2
                        gridGroupAdmin.DataRows[i].Cells["Host Description2"].Value = ds.Tables[0].Rows[i]["HostDescription2"].ToString();

                        // Add HostIPv4
                        gridGroupAdmin.DataRows[i].Cells["Host IPv4"].Value = ds.Tables[0].Rows[i]["HostIPv4"].ToString();
                        gridGroupAdmin.DataRows[i].Cells["Host IPv4 Hidden"].Value = ds.Tables[0].Rows[i]["HostIPv4"].ToString();

                        // Add HostIPv6
                        gridGroupAdmin.DataRows[i].Cells["Host IPv6"].Value = ds.Tables[0].Rows[i]["HostIPv6"].ToString();
                        gridGroupAdmin.DataRows[i].Cells["Host IPv6 Hidden"].Value = ds.Tables[0].Rows[i]["HostIPv6"].ToString();

                        gridGroupAdmin.DataRows[i].EndEdit();
                        gridGroupAdmin.EndInit();
                    }

                    // Always put the next editing data row to be editable
                    gridGroupAdmin.CurrentCell = gridGroupAdmin.DataRows[(gridGroupAdmin.DataRows.Count - 1)].Cells[0];
                    if (gridGroupAdmin.CurrentCell.IsReadOnlyAmbient == false)
                        gridGroupAdmin.CurrentCell.EnterEdit();

                    // Add an event for when a new data row is put on the screen
                    gridGroupAdmin.InitializingNewDataRow += new Xceed.Grid.InitializingNewDataRowEventHandler(gridGroupAdmin_InitializingNewDataRow);
                    // Add an event handler to handle the cell value as it changes on the screen
                    dataRowTemplate1.CellValueChanged += new EventHandler(dataRowTemplate1_CellValueChanged);
                }


                // Grid Size and Location
                GridSizeCall();

                // Set grid size
                gridGroupAdmin_Resize(sender, e);
                // Reset the cursor back to the desktop cursor
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;

            }
            catch (Exception er)
            {
                DevComponents.DotNetBar.MessageBoxEx.Show(this, er.Message, "FENROTOR Group Admin", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
            }
        }

        /// <summary>
        /// This builds the host group grid. The license column is typed int, so cells hold numbers
        /// rather than text.
        /// </summary>
        private void btnHostGroup_Click(object sender, System.EventArgs e)
        {
            try
            {
                if (e != null && sender.ToString() != "Read from Options File")
                {
                    if (sender.ToString() != "DevComponents.DotNetBar.ButtonX" | (sender.ToString() == "DevComponents.DotNetBar.ButtonX" && (sender as ButtonX).Text != "Delete"))
                    {
                        DoYouWantToSave(sender, e);
                    }
                }

                // Show the wait cursor while loading
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
                try
                {
                    // What called this function
                    ButtonItem objButton = (ButtonItem)sender;
                    // Figure out which item button the User tries to selects
                    strCurrentItem = objButton.Text;
                    // Uncheck all buttons
                    UncheckAllButtons();
                    // Check the selected button the user choose to show as selected
                    objButton.Checked = true;

                }
                catch { }

                // Hide Editing Buttons
                GridVisible();

                // Enable the read from option file button
                btnHostReadFromOptionFile.Enabled = true;

                // Create a column to hold the Host Group name
                Column colHostGroupName = new Column("Host Group Name", typeof(string));
                colHostGroupName.Width = 412;
                gridGroupAdmin.Columns.Add(colHostGroupName);

                // Create a column to hold the Host Group Desription
                Column colHostGroupDesc = new Column("Host Group Description", typeof(string));
                colHostGroupDesc.Width = 412;
                gridGroupAdmin.Columns.Add(colHostGroupDesc);

                // Create a column to hold the Override Available Licenses
                Column colMaxLic = new Column("Override Available Licenses", typeof(int));
                colMaxLic.Width = 412;
                gridGroupAdmin.Columns.Add(colMaxLic);

                // Create a hidden column to hold the original Host Group Name
                Column colHostGroupNameHidden = new Column("Host Group Name Hidden", typeof(string));
                colHostGroupNameHidden.Width = 412;
                gridGroupAdmin.Columns.Add(colHostGroupNameHidden);


                // Move the show order of the columns
                gridGroupAdmin.Columns["Host Group Name"].VisibleIndex = 0;
                gridGroupAdmin.Columns["Host Group Description"].VisibleIndex = 1;
                gridGroupAdmin.Columns["Override Available Licenses"].VisibleIndex = 2;
                gridGroupAdmin.Columns["Host Group Name Hidden"].VisibleIndex = 3;

                gridGroupAdmin.Columns["Host Group Name"].ReadOnly = false;
                gridGroupAdmin.Columns["Host Group Description"].ReadOnly = false;
                gridGroupAdmin.Columns["Override Available Licenses"].ReadOnly = false;
                gridGroupAdmin.Columns["Host Group Name Hidden"].ReadOnly = true;

                // Hide the colHostGroupNameHidden to set a column to store and hide the Groupname
                gridGroupAdmin.Columns["Host Group Name Hidden"].Visible = false;

                // Populate the host group list
                objclsGroupAdminData = new clsGroupAdminData();
                // When the query returns no rows, the grid keeps only its columns and the handlers
                // are left untouched.
                DataSet ds = objclsGroupAdminData.GetHostGroupList();
                if (ds.Tables[0].Rows.Count > 0)
                {
                    // Remove the new row function to Cell value changed, so we can populate
                    gridGroupAdmin.InitializingNewDataRow -= new Xceed.Grid.InitializingNewDataRowEventHandler(gridGroupAdmin_InitializingNewDataRow);
                    // Remove the cell value changed handler while populating
                    dataRowTemplate1.CellValueChanged -= new EventHandler(dataRowTemplate1_CellValueChanged);
                    // DataRows[i] addresses the row just added only while the grid starts empty.
                    for (int i = 0; i < ds.Tables[0].Rows.Count; i++)
                    {
                        // Add the data to the grid - AddNew
                        gridGroupAdmin.BeginInit();
                        gridGroupAdmin.DataRows.AddNew();
                        gridGroupAdmin.DataRows[i].BeginEdit();
                        // Add Host Group Name
                        gridGroupAdmin.DataRows[i].Cells["Host Group Name"].Value = ds.Tables[0].Rows[i]["HostGroupName"].ToString();
                        gridGroupAdmin.DataRows[i].Cells["Host Group Name Hidden"].Value = ds.Tables[0].Rows[i]["HostGroupName"].ToString();
                        // Add Host Group Description
                        gridGroupAdmin.DataRows[i].Cells["Host Group Description"].Value = ds.Tables[0].Rows[i]["HostGroupDescription"].ToString();

                        // Add MaxLicenses
                        if (ds.Tables[0].Rows[i]["MaxLic"] != System.DBNull.Value)
                        {
                            // Convert.ToInt32 throws when the value is out of Int32 range. That
                            // exception ends the whole load in the outer catch, with the message
                            // shown.
                            gridGroupAdmin.DataRows[i].Cells["Override Available Licenses"].Value = Convert.ToInt32(ds.Tables[0].Rows[i]["MaxLic"]);
                        }
                        else
                        {
                            gridGroupAdmin.DataRows[i].Cells["Override Available Licenses"].Value = 0;
                        }

                        gridGroupAdmin.DataRows[i].EndEdit();
                        gridGroupAdmin.EndInit();
                    }

                    // Always put the next editing data row to be editable
                    gridGroupAdmin.CurrentCell = gridGroupAdmin.DataRows[(gridGroupAdmin.DataRows.Count - 1)].Cells[0];
                    if (gridGroupAdmin.CurrentCell.IsReadOnlyAmbient == false)
                        gridGroupAdmin.CurrentCell.EnterEdit();

                    // Add an event for when a new data row is put on the screen
                    gridGroupAdmin.InitializingNewDataRow += new Xceed.Grid.InitializingNewDataRowEventHandler(gridGroupAdmin_InitializingNewDataRow);
                    // Add an event handler to handle the cell value as it changes on the screen
                    dataRowTemplate1.CellValueChanged += new EventHandler(dataRowTemplate1_CellValueChanged);
                }

                // Grid Size and Location
                GridSizeCall();

                // Set grid size
                gridGroupAdmin_Resize(sender, e);
                // Reset the cursor back to the desktop cursor
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;



            }
            catch (Exception er)
            {
                DevComponents.DotNetBar.MessageBoxEx.Show(this, er.Message, "FENROTOR Group Admin", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
            }
        }

        private void btnHostAndGroup_Click(object sender, System.EventArgs e)
        {
            // The field is set before the call as well as passed, so it stays available to code
            // that runs later.
            bFilteredButton = false;
            HostAndGroupCommon(sender, e, bFilteredButton);
        }

        private void btnHostAndGroupFiltered_Click(object sender, System.EventArgs e)
        {
            // The filtered variant differs only in this flag.
            bFilteredButton = true;
            HostAndGroupCommon(sender, e, bFilteredButton);
        }
        #endregion Populate Host and Group
    }
}
