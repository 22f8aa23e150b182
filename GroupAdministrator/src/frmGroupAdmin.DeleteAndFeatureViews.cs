/*
 * Handles the delete button and two of the view buttons on the group admin form. A view button
 * stores its text in strCurrentItem and checks itself as the only checked view button. It then
 * rebuilds the grid columns, creates a fresh clsGroupAdminData and fills the grid from the list
 * that object returns, with the grid's new-row and cell-change handlers detached while rows are
 * added. The delete handler later switches on strCurrentItem to pick what to delete and calls
 * through the same data object. It deletes every selected grid row inside one transaction per
 * click and removes rows from the grid only after the commit. The two feature-and-group buttons
 * only set the filter flag and pass control to FeatureAndGroupCommon.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Windows.Forms;
using DevComponents.DotNetBar.Rendering;
using DevComponents.DotNetBar;
using DevComponents.Editors;
using Microsoft.Practices.EnterpriseLibrary.Data;
using System.Data.Common;
using System.IO;

namespace Group_Administrator
{
    public partial class frmGroupAdmin : Office2007RibbonForm
    {
        #region "Event Handlers"           
        //Delete a record
        private void btnDelete_Click(object sender, EventArgs e)
        {
            // DoYouWantToSave runs first, before the selection is checked, so it is called even
            // when nothing ends up deleted or the user answers No.
            DoYouWantToSave(sender, e);
            try
            {
                // With no rows selected the handler stops here: no prompt, no database access, no
                // grid change.
                if (gridGroupAdmin.SelectedRows.Count > 0)
                {
                    DialogResult dr;
                    // The four junction views list links between an item and a group, so their
                    // prompt speaks of associations, while every other view gets the record
                    // wording. These are the same strings the switch below uses as case labels.
                    if (strCurrentItem == "tabFeatureAndGroup" || strCurrentItem == "tabServerAndGroupList" || strCurrentItem == "tabUserAndGroupList" || strCurrentItem == "tabHostAndGroupList")
                    {
                        // In a YesNo box Button2 is No, so pressing Enter without choosing
                        // declines the delete.
                        dr = MessageBoxEx.Show(this, "Do you want to delete selected association(s)?", "FENROTOR Group Admin", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2);
                    }
                    else
                    {
                        dr = MessageBoxEx.Show(this, "Do you want to delete selected record(s)?", "FENROTOR Group Admin", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2);
                    }

                    // Any answer other than Yes leaves both the database and the grid untouched.
                    if (dr == DialogResult.Yes)
                    {
                        Cursor.Current = Cursors.WaitCursor;

                        //create database object
                        Database db = DatabaseFactory.CreateDatabase();
                        db.CreateConnection();

                        // Every case below starts its transaction on this opened connection. The
                        // using block closes it when the switch ends, whether it ends normally or
                        // through the rethrow from a case.
                        using (DbConnection connection = db.CreateConnection())
                        {
                            //open connecction
                            connection.Open();
                            // strCurrentItem holds the Text of the last view button clicked, set
                            // by handlers such as btnFeature_Click, so each case label must match
                            // a button text exactly. A value that matches no case passes through
                            // with nothing deleted and the grid left as it is.
                            switch (strCurrentItem)
                            {
                                case "Feature":
                                    // Each case follows one pattern: a single transaction for the
                                    // whole selection, one delete call per selected row keyed on
                                    // trimmed cell text, a commit, then removal of the rows from
                                    // the grid. If the third of five rows fails, the first two
                                    // deletes are rolled back as well and no grid row is removed.
                                    DbTransaction transactionApp = connection.BeginTransaction(); 
                                    try
                                    {
                                        // Keys are read with Value.ToString(), so a selected row
                                        // whose key cell holds no value throws here, and that
                                        // rolls back the whole selection.
                                        foreach (Xceed.Grid.DataRow row in gridGroupAdmin.SelectedRows)
                                        {
                                            //Delete the AppName in SQL Server database
                                            objclsGroupAdminData.DeleteAppName(db, transactionApp, row.Cells["Feature Name"].Value.ToString().Trim());
                                        }
                                        // The commit comes before DeleteGridRows, so the grid
                                        // loses rows only after the database has.
                                        transactionApp.Commit();
                                        //Delete row from grid
                                        DeleteGridRows();
                                    }
                                    catch
                                    {
                                        // The exception goes on after the rollback to the outer
                                        // catch, which shows it.
                                        transactionApp.Rollback();
                                        throw;
                                    }
                                    break;
                                case "Feature Group":
                                    // Feature groups are deleted by group name alone, taken from
                                    // the Feature Group Name column.
                                    DbTransaction transactionGrp = connection.BeginTransaction();
                                    try
                                    {
                                        foreach (Xceed.Grid.DataRow row in gridGroupAdmin.SelectedRows)
                                        {
                                            objclsGroupAdminData.DeleteAppGroup(db, transactionGrp, row.Cells["Feature Group Name"].Value.ToString().Trim());
                                        }
                                        transactionGrp.Commit();
                                        DeleteGridRows();
                                    }
                                    catch
                                    {
                                        transactionGrp.Rollback();
                                        throw;
                                    }
                                    break;
                                // All four wildcard views call the same DeleteWildcardFeatureList
                                // with a three-part key of item type, wildcard and item group, and
                                // the item type is what tells their rows apart.
                                case "Wildcard Feature":
                                    DbTransaction transactionWildCardFeature = connection.BeginTransaction();
                                    try
                                    {
                                        foreach (Xceed.Grid.DataRow row in gridGroupAdmin.SelectedRows)
                                        {
                                            // In this case the item type passed is the Item Type
                                            // cell's NullText property, not its Value.
                                            objclsGroupAdminData.DeleteWildcardFeatureList(db, transactionWildCardFeature, row.Cells["Item Type"].NullText.Trim(), row.Cells["Wildcard"].Value.ToString().Trim(), row.Cells["Item Group"].Value.ToString().Trim());
                                        }
                                        transactionWildCardFeature.Commit();
                                        DeleteGridRows();
                                    }
                                    catch
                                    {
                                        transactionWildCardFeature.Rollback();
                                        throw;
                                    }
                                    break;
                                // Junction rows are identified by a pair of names, so both the
                                // feature name and the group name are passed for each selected
                                // row.
                                case "tabFeatureAndGroup":
                                    DbTransaction transactionAppAndGroup = connection.BeginTransaction();
                                    try
                                    {
                                        foreach (Xceed.Grid.DataRow row in gridGroupAdmin.SelectedRows)
                                        {
                                            objclsGroupAdminData.DeleteAppGroupsJunction(db, transactionAppAndGroup, row.Cells["Feature Name"].Value.ToString().Trim(), row.Cells["Feature Group Name"].Value.ToString().Trim());
                                        }
                                        transactionAppAndGroup.Commit();
                                        DeleteGridRows();
                                    }
                                    catch
                                    {
                                        transactionAppAndGroup.Rollback();
                                        throw;
                                    }
                                    break;
                                case "Server":
                                    // The server cases repeat the feature pattern with the Server
                                    // Name and Server Group Name columns as keys.
                                    DbTransaction transactionServer = connection.BeginTransaction();
                                    try
                                    {
                                        foreach (Xceed.Grid.DataRow row in gridGroupAdmin.SelectedRows)
                                        {
                                            //Delete the ServerName in SQL Server database
                                            objclsGroupAdminData.DeleteServerName(db, transactionServer, row.Cells["Server Name"].Value.ToString().Trim());
                                        }
                                        transactionServer.Commit();
                                        //Delete row from grid
                                        DeleteGridRows();
                                    }
                                    catch
                                    {
                                        transactionServer.Rollback();
                                        throw;
                                    }
                                    break;
                                case "Server Group":
                                    DbTransaction transactionServerGrp = connection.BeginTransaction();
                                    try
                                    {
                                        foreach (Xceed.Grid.DataRow row in gridGroupAdmin.SelectedRows)
                                        {
                                            //Delete the ServerName group in SQL Server database
                                            objclsGroupAdminData.DeleteServerGroup(db, transactionServerGrp, row.Cells["Server Group Name"].Value.ToString().Trim());
                                        }
                                        transactionServerGrp.Commit();
                                        //Delete row from grid
                                        DeleteGridRows();
                                    }
                                    catch
                                    {
                                        transactionServerGrp.Rollback();
                                        throw;
                                    }
                                    break;
                                case "Wildcard Server":
                                    // This case makes the same call as the feature wildcard case
                                    // and again takes the item type from the cell's NullText.
                                    DbTransaction transactionServerWildCard = connection.BeginTransaction();
                                    try
                                    {
                                        foreach (Xceed.Grid.DataRow row in gridGroupAdmin.SelectedRows)
                                        {
                                            objclsGroupAdminData.DeleteWildcardFeatureList(db, transactionServerWildCard, row.Cells["Item Type"].NullText.Trim(), row.Cells["Wildcard"].Value.ToString().Trim(), row.Cells["Item Group"].Value.ToString().Trim());
                                        }
                                        transactionServerWildCard.Commit();
                                        DeleteGridRows();
                                    }
                                    catch
                                    {
                                        transactionServerWildCard.Rollback();
                                        throw;
                                    }
                                    break;
                                case "tabServerAndGroupList":
                                    // Each server link is keyed on the server name and the server
                                    // group name together.
                                    DbTransaction transactionServerAndGroup = connection.BeginTransaction();
                                    try
                                    {
                                        foreach (Xceed.Grid.DataRow row in gridGroupAdmin.SelectedRows)
                                        {
                                            objclsGroupAdminData.DeleteServerGroupsJunction(db, transactionServerAndGroup, row.Cells["Server Name"].Value.ToString().Trim(), row.Cells["Server Group Name"].Value.ToString().Trim());
                                        }
                                        transactionServerAndGroup.Commit();
                                        DeleteGridRows();
                                    }
                                    catch
                                    {
                                        transactionServerAndGroup.Rollback();
                                        throw;
                                    }
                                    break;
                                case "User":
                                    // The user cases follow the same pattern, keyed on the User
                                    // Name and User Group Name columns.
                                    DbTransaction transactionUser = connection.BeginTransaction();
                                    try
                                    {
                                        foreach (Xceed.Grid.DataRow row in gridGroupAdmin.SelectedRows)
                                        {
                                            //Delete the UserName in SQL Server database
                                            objclsGroupAdminData.DeleteUserName(db, transactionUser, row.Cells["User Name"].Value.ToString().Trim());
                                        }
                                        transactionUser.Commit();
                                        //Delete row from grid
                                        DeleteGridRows();
                                    }
                                    catch
                                    {
                                        transactionUser.Rollback();
                                        throw;
                                    }
                                    break;
                                case "User Group":
                                    DbTransaction transactionUserGrp = connection.BeginTransaction();
                                    try
                                    {
                                        foreach (Xceed.Grid.DataRow row in gridGroupAdmin.SelectedRows)
                                        {
                                            //Delete the User name group in SQL Server database
                                            objclsGroupAdminData.DeleteUserGroupName(db, transactionUserGrp, row.Cells["User Group Name"].Value.ToString().Trim());
                                        }
                                        transactionUserGrp.Commit();
                                        //Delete row from grid
                                        DeleteGridRows();
                                    }
                                    catch
                                    {
                                        transactionUserGrp.Rollback();
                                        throw;
                                    }
                                    break;
                                case "Wildcard User":
                                    DbTransaction transactionUserWildCard = connection.BeginTransaction();
                                    try
                                    {
                                        foreach (Xceed.Grid.DataRow row in gridGroupAdmin.SelectedRows)
                                        {
                                            // As in the feature and server wildcard cases, the
                                            // item type passed is the cell's NullText.
                                            objclsGroupAdminData.DeleteWildcardFeatureList(db, transactionUserWildCard, row.Cells["Item Type"].NullText.Trim(), row.Cells["Wildcard"].Value.ToString().Trim(), row.Cells["Item Group"].Value.ToString().Trim());
                                        }
                                        transactionUserWildCard.Commit();
                                        DeleteGridRows();
                                    }
                                    catch
                                    {
                                        transactionUserWildCard.Rollback();
                                        throw;
                                    }
                                    break;
                                case "tabUserAndGroupList":
                                    DbTransaction transactionUserAndGroup = connection.BeginTransaction();
                                    try
                                    {
                                        foreach (Xceed.Grid.DataRow row in gridGroupAdmin.SelectedRows)
                                        {
                                            // Each user link is keyed on the user name and the
                                            // user group name together.
                                            objclsGroupAdminData.DeleteUserNameGroupList(db, transactionUserAndGroup, row.Cells["User Name"].Value.ToString().Trim(), row.Cells["User Group Name"].Value.ToString().Trim());
                                        }
                                        transactionUserAndGroup.Commit();
                                        DeleteGridRows();
                                    }
                                    catch
                                    {
                                        transactionUserAndGroup.Rollback();
                                        throw;
                                    }
                                    break;
                                case "Host":
                                    // The host cases follow the same pattern, keyed on the Host
                                    // Name and Host Group Name columns.
                                    DbTransaction transactionHost = connection.BeginTransaction();
                                    try
                                    {
                                        foreach (Xceed.Grid.DataRow row in gridGroupAdmin.SelectedRows)
                                        {
                                            //Delete the HostName in SQL Server database
                                            objclsGroupAdminData.DeleteHostName(db, transactionHost, row.Cells["Host Name"].Value.ToString().Trim());
                                        }
                                        transactionHost.Commit();
                                        //Delete row from grid
                                        DeleteGridRows();
                                    }
                                    catch
                                    {
                                        transactionHost.Rollback();
                                        throw;
                                    }
                                    break;
                                case "Host Group":
                                    DbTransaction transactionHostGrp = connection.BeginTransaction();
                                    try
                                    {
                                        foreach (Xceed.Grid.DataRow row in gridGroupAdmin.SelectedRows)
                                        {
                                            //Delete the Host name group in SQL Server database
                                            objclsGroupAdminData.DeleteHostGroupName(db, transactionHostGrp, row.Cells["Host Group Name"].Value.ToString().Trim());
                                        }
                                        transactionHostGrp.Commit();
                                        //Delete row from grid
                                        DeleteGridRows();
                                    }
                                    catch
                                    {
                                        transactionHostGrp.Rollback();
                                        throw;
                                    }
                                    break;
                                case "Wildcard Host":
                                    // Unlike the other wildcard cases, this one passes the Item
                                    // Type cell's Value and falls back to NullText only when that
                                    // Value is null.
                                    DbTransaction transactionHostWildCard = connection.BeginTransaction();
                                    try
                                    {
                                        foreach (Xceed.Grid.DataRow row in gridGroupAdmin.SelectedRows)
                                        {
                                            // Same three-part key as the other wildcard cases. A row
                                            // typed in without a type shows, and was saved as, the
                                            // NullText "Host".
                                            objclsGroupAdminData.DeleteWildcardFeatureList(db, transactionHostWildCard, (row.Cells["Item Type"].Value ?? row.Cells["Item Type"].NullText).ToString().Trim(), row.Cells["Wildcard"].Value.ToString().Trim(), row.Cells["Item Group"].Value.ToString().Trim());
                                        }
                                        transactionHostWildCard.Commit();
                                        DeleteGridRows();
                                    }
                                    catch
                                    {
                                        transactionHostWildCard.Rollback();
                                        throw;
                                    }
                                    break;
                                case "tabHostAndGroupList":
                                    // Each host link is keyed on the host name and the host group
                                    // name together.
                                    DbTransaction transactionHostAndGroup = connection.BeginTransaction();
                                    try
                                    {
                                        foreach (Xceed.Grid.DataRow row in gridGroupAdmin.SelectedRows)
                                        {
                                            objclsGroupAdminData.DeleteHostNameGroupList(db, transactionHostAndGroup, row.Cells["Host Name"].Value.ToString().Trim(), row.Cells["Host Group Name"].Value.ToString().Trim());
                                        }
                                        transactionHostAndGroup.Commit();
                                        DeleteGridRows();
                                    }
                                    catch
                                    {
                                        transactionHostAndGroup.Rollback();
                                        throw;
                                    }
                                    break;
                            }
                            // The inner catches pass failures on after the rollback, so this line
                            // is reached only when the delete went through.
                            Cursor.Current = Cursors.Default;
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                // This catches a failed, rolled-back delete and errors outside the per-case
                // transactions, such as creating the database object or opening the connection.
                MessageBoxEx.Show(this, ex.Message, "FENROTOR Group Admin", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
            }
        }
        //Feature List
        private void btnFeature_Click(object sender, EventArgs e)
        {
            //Get list of all configured features
            try
            {
                // DoYouWantToSave is skipped when e is null, when the sender's string form is
                // "Read from Options File", or when the sender is a ButtonX whose text is Delete.
                // The single | evaluates both sides, but the && on the right checks the type
                // string before the as-cast is dereferenced, so a sender of another type never
                // reaches the Text read.
                if (e!= null && sender.ToString() != "Read from Options File")
                    if (sender.ToString() != "DevComponents.DotNetBar.ButtonX" |((sender.ToString() == "DevComponents.DotNetBar.ButtonX") && (sender as DevComponents.DotNetBar.ButtonX).Text != "Delete"))
                        DoYouWantToSave(sender, e);

                // Only a ButtonItem sender updates the view state. With any other sender the cast
                // throws into the empty catch, so strCurrentItem and the checked buttons keep
                // their old values while the grid is still rebuilt for features below.
                try
                {
                    Cursor.Current = Cursors.WaitCursor;
                    ButtonItem btnClicked = (ButtonItem)sender;
                    // btnDelete_Click later switches on this text, so a delete in this view
                    // reaches its Feature case only if this button's text is exactly Feature.
                    strCurrentItem = btnClicked.Text;
                    //Uncheck all buttons
                    UncheckAllButtons();
                    //Check clicked button
                    btnClicked.Checked =true;
                }
                catch
                {
                }
                // Set visibility of grid
                GridVisible();
                //Create Columns
                Xceed.Grid.Column AppNameColumn = new Xceed.Grid.Column("Feature Name", typeof(System.String));
                // Each column gets a fixed width of 412, except the hidden copy below, which gets
                // 1.
                AppNameColumn.Width = 412;
                gridGroupAdmin.Columns.Add(AppNameColumn);

                Xceed.Grid.Column DescriptionColumn = new Xceed.Grid.Column("Feature Description", typeof(System.String));
                DescriptionColumn.Width = 412;
                gridGroupAdmin.Columns.Add(DescriptionColumn);

                // The column is typed Int32 to match the Convert.ToInt32 applied to MaxLic when
                // rows are filled.
                Xceed.Grid.Column AppNameUnitColumn = new Xceed.Grid.Column("Override Available Licenses", typeof(System.Int32));
                AppNameUnitColumn.Width = 412;
                gridGroupAdmin.Columns.Add(AppNameUnitColumn);

                // This hidden, read-only copy gets the same name as Feature Name at load. Because
                // the visible name cell is editable, the copy keeps the name as it was read from
                // the database.
                Xceed.Grid.Column AppNameHiddenColumn = new Xceed.Grid.Column("Feature Name Hidden", typeof(System.String));
                AppNameHiddenColumn.Width = 1;
                gridGroupAdmin.Columns.Add(AppNameHiddenColumn);

                // These indexes fix the display order to the order of creation, with the hidden
                // copy last.
                gridGroupAdmin.Columns["Feature Name"].VisibleIndex = 0;
                gridGroupAdmin.Columns["Feature Description"].VisibleIndex = 1;
                gridGroupAdmin.Columns["Override Available Licenses"].VisibleIndex = 2;
                gridGroupAdmin.Columns["Feature Name Hidden"].VisibleIndex = 3;

                gridGroupAdmin.Columns["Feature Name"].ReadOnly = false;
                gridGroupAdmin.Columns["Feature Description"].ReadOnly = false;
                gridGroupAdmin.Columns["Override Available Licenses"].ReadOnly = false;
                // The copy is set read-only and invisible, so only code can change it after load.
                gridGroupAdmin.Columns["Feature Name Hidden"].ReadOnly = true;
                gridGroupAdmin.Columns["Feature Name Hidden"].Visible = false;

                // Styling runs after all four columns exist, so it applies to them as well.
                GroupAdminGridStyle();

                // A fresh data object replaces the shared field on every view click.
                // btnDelete_Click calls its delete methods through this field, so it uses
                // whichever object the last view click created.
                objclsGroupAdminData = new clsGroupAdminData();
                // The first table of the result is expected to hold AppName, Description and
                // MaxLic columns, which are the names read below.
                DataSet dsFeatures = objclsGroupAdminData.GetAppNameList();
                // When no rows come back, the grid keeps its new columns with no rows, and the two
                // handlers are neither detached nor reattached.
                if (dsFeatures.Tables[0].Rows.Count > 0)
                {
                    //unhook events
                    gridGroupAdmin.InitializingNewDataRow -= new Xceed.Grid.InitializingNewDataRowEventHandler(gridGroupAdmin_InitializingNewDataRow);
                    // Both handlers are detached so they don't run for rows this loop adds, and
                    // they are reattached once the loop and the focus step are done.
                    dataRowTemplate1.CellValueChanged -= new EventHandler(dataRowTemplate1_CellValueChanged);

                    for (int i = 0; i < dsFeatures.Tables[0].Rows.Count; i++)
                    {
                        gridGroupAdmin.BeginInit();
                        // Writing to DataRows[i] right after AddNew assumes the grid held no data
                        // rows before the loop, so the row added on pass i sits at index i.
                        gridGroupAdmin.DataRows.AddNew();
                        //begin edit
                        gridGroupAdmin.DataRows[i].BeginEdit();
                        //Populate the AppName cell in the grid
                        gridGroupAdmin.DataRows[i].Cells["Feature Name"].Value = dsFeatures.Tables[0].Rows[i]["AppName"].ToString();
                        //Hidden appName value
                        gridGroupAdmin.DataRows[i].Cells["Feature Name Hidden"].Value = dsFeatures.Tables[0].Rows[i]["AppName"].ToString();
                        //Populate the AppName Description cell in the grid
                        gridGroupAdmin.DataRows[i].Cells["Feature Description"].Value = dsFeatures.Tables[0].Rows[i]["Description"].ToString();

                        //Populate the MaxLic cell in the grid
                        if (dsFeatures.Tables[0].Rows[i]["MaxLic"] != DBNull.Value)
                        {
                           
                            // A non-null MaxLic is converted to an int, so a stored 25 shows as
                            // 25.
                            gridGroupAdmin.DataRows[i].Cells["Override Available Licenses"].Value = Convert.ToInt32(dsFeatures.Tables[0].Rows[i]["MaxLic"]);
                        }
                        else
                        {
                            // A NULL MaxLic is shown as 0, the same as a stored zero.
                            gridGroupAdmin.DataRows[i].Cells["Override Available Licenses"].Value = 0;
                        }                        

                        //end edit
                        gridGroupAdmin.DataRows[i].EndEdit();
                        // BeginInit and EndInit wrap each row on its own, not the loop as a whole.
                        gridGroupAdmin.EndInit();
                    }
                    //Position focus on the new row AppName field
                    gridGroupAdmin.CurrentCell = gridGroupAdmin.DataRows[gridGroupAdmin.DataRows.Count - 1].Cells[0];
                    // Focus moves to the first cell of the last loaded row, and edit mode starts
                    // only if the cell's ambient read-only state allows it, which can also come
                    // from its column or grid rather than the cell alone.
                    if (!gridGroupAdmin.CurrentCell.IsReadOnlyAmbient)
                    {
                        gridGroupAdmin.CurrentCell.EnterEdit();
                    }

                    //rehook events
                    gridGroupAdmin.InitializingNewDataRow += new Xceed.Grid.InitializingNewDataRowEventHandler(gridGroupAdmin_InitializingNewDataRow);
                    dataRowTemplate1.CellValueChanged += new EventHandler(dataRowTemplate1_CellValueChanged);
                }
                // Sizing runs whether or not any rows were loaded.
                GridSizeCall();
                // The grid's Resize handler is called directly with this click's sender and
                // arguments, without an actual resize.
                gridGroupAdmin_Resize(sender, e);
                // The cursor goes back to default only on this success path; on an exception the
                // message box below is shown instead.
                Cursor.Current = Cursors.Default;
            }
            catch (Exception ex)
            {
                // Errors from column setup, the data call or row filling all end here, and the
                // grid keeps whatever had been built up to that point.
                MessageBoxEx.Show(this, ex.Message, "FENROTOR Group Admin", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
            }
        }
        /// <summary>
        /// Clears Checked on all twenty view buttons, five for each of the feature, server, user
        /// and host sections. Each view handler calls it and then checks its own button, leaving
        /// exactly one checked.
        /// </summary>
        private void UncheckAllButtons()
        {
            btnFeature.Checked = false;
            btnFeatureGroup.Checked = false;
            btnFeatureAndGroup.Checked = false;
            btnFeatureAndGroupFiltered.Checked = false;
            btnWildCardFeature.Checked = false;
            btnServer.Checked = false;
            btnServerGroup.Checked = false;
            btnServerAndGroup.Checked = false;
            btnServerAndGroupFiltered.Checked = false;
            btnWildCardServer.Checked = false;
            btnUser.Checked = false;
            btnUserGroup.Checked = false;
            btnUserAndGroup.Checked = false;
            btnUserAndGroupFiltered.Checked = false;
            btnWildCardUser.Checked = false;
            btnHost.Checked = false;
            btnHostGroup.Checked = false;
            btnHostAndGroup.Checked = false;
            btnHostAndGroupFiltered.Checked = false;
            btnWildCardHost.Checked = false;
        }

        //Feature Group List
        private void btnFeatureGroup_Click(object sender, EventArgs e)
        {
            //Get list of all configured groups
            try
            {
               // This uses the same rule as btnFeature_Click for when DoYouWantToSave is called.
               if (e != null && sender.ToString() != "Read from Options File")
                    if (sender.ToString() != "DevComponents.DotNetBar.ButtonX" | ((sender.ToString() == "DevComponents.DotNetBar.ButtonX") && (sender as DevComponents.DotNetBar.ButtonX).Text != "Delete"))
                        DoYouWantToSave(sender, e);

                // As in btnFeature_Click, a sender that is not a ButtonItem falls into the empty
                // catch and leaves the view state unchanged.
                try
                {
                Cursor.Current = Cursors.WaitCursor;
                ButtonItem btnClicked = (ButtonItem)sender;
                // btnDelete_Click reaches its Feature Group case only if this button's text is
                // exactly Feature Group.
                strCurrentItem = btnClicked.Text;
                //Uncheck all buttons
                UncheckAllButtons();
                //Check clicked button
                btnClicked.Checked = true;
                }
                catch
                {
                }
                // Set visibility of grid
                GridVisible();
                //Create Columns
                Xceed.Grid.Column AppNameGroupColumn = new Xceed.Grid.Column("Feature Group Name", typeof(System.String));
                // Widths follow the feature view: 412 for the three shown columns and 1 for the
                // hidden copy.
                AppNameGroupColumn.Width = 412;
                gridGroupAdmin.Columns.Add(AppNameGroupColumn);

                Xceed.Grid.Column DescriptionColumn = new Xceed.Grid.Column("Feature Group Description", typeof(System.String));
                DescriptionColumn.Width = 412;
                gridGroupAdmin.Columns.Add(DescriptionColumn);

                Xceed.Grid.Column AppNameGroupUnitColumn = new Xceed.Grid.Column("Override Available Licenses", typeof(System.Int32));
                AppNameGroupUnitColumn.Width = 412;
                gridGroupAdmin.Columns.Add(AppNameGroupUnitColumn);

                // This hidden, read-only copy keeps the group name as loaded, while the visible
                // name cell stays editable.
                Xceed.Grid.Column AppNameGroupHiddenColumn = new Xceed.Grid.Column("Feature Group Name Hidden", typeof(System.String));
                AppNameGroupHiddenColumn.Width = 1;
                gridGroupAdmin.Columns.Add(AppNameGroupHiddenColumn);

                gridGroupAdmin.Columns["Feature Group Name"].VisibleIndex = 0;
                gridGroupAdmin.Columns["Feature Group Description"].VisibleIndex = 1;
                gridGroupAdmin.Columns["Override Available Licenses"].VisibleIndex = 2;
                gridGroupAdmin.Columns["Feature Group Name Hidden"].VisibleIndex = 3;

                gridGroupAdmin.Columns["Feature Group Name"].ReadOnly = false;
                gridGroupAdmin.Columns["Feature Group Description"].ReadOnly = false;
                gridGroupAdmin.Columns["Override Available Licenses"].ReadOnly = false;
                gridGroupAdmin.Columns["Feature Group Name Hidden"].ReadOnly = true;
                gridGroupAdmin.Columns["Feature Group Name Hidden"].Visible = false;

                // Styling runs only after the four group columns have been added.
                GroupAdminGridStyle();

                objclsGroupAdminData = new clsGroupAdminData();
                // Each returned row supplies AppGroupName, Description and MaxLic, and
                // AppGroupName fills both the visible and the hidden name cells.
                DataSet dsFeatureGroups = objclsGroupAdminData.GetAppGroupList();
                if (dsFeatureGroups.Tables[0].Rows.Count > 0)
                {
                    //unhook events
                    gridGroupAdmin.InitializingNewDataRow -= new Xceed.Grid.InitializingNewDataRowEventHandler(gridGroupAdmin_InitializingNewDataRow);
                    // The handlers stay detached during the fill and are reattached after focus is
                    // placed, as in the feature view.
                    dataRowTemplate1.CellValueChanged -= new EventHandler(dataRowTemplate1_CellValueChanged);

                    for (int i = 0; i < dsFeatureGroups.Tables[0].Rows.Count; i++)
                    {
                        gridGroupAdmin.BeginInit();
                        // As in the feature view, row i of the result lands at grid index i only
                        // if the grid was empty before the loop.
                        gridGroupAdmin.DataRows.AddNew();
                        //begin edit
                        gridGroupAdmin.DataRows[i].BeginEdit();
                        //Populate the AppNameGroup cell in the grid
                        gridGroupAdmin.DataRows[i].Cells["Feature Group Name"].Value = dsFeatureGroups.Tables[0].Rows[i]["AppGroupName"].ToString();
                        //Hidden appName value
                        gridGroupAdmin.DataRows[i].Cells["Feature Group Name Hidden"].Value = dsFeatureGroups.Tables[0].Rows[i]["AppGroupName"].ToString();
                        //Populate the AppNameGroup Description cell in the grid
                        gridGroupAdmin.DataRows[i].Cells["Feature Group Description"].Value = dsFeatureGroups.Tables[0].Rows[i]["Description"].ToString();

                        //Populate the MaxLic cell in the grid
                        if (dsFeatureGroups.Tables[0].Rows[i]["MaxLic"] != DBNull.Value)
                        {

                            // A non-null MaxLic is converted to an int for the Int32 column.
                            gridGroupAdmin.DataRows[i].Cells["Override Available Licenses"].Value = Convert.ToInt32(dsFeatureGroups.Tables[0].Rows[i]["MaxLic"]);
                        }
                        else
                        {
                            // A NULL MaxLic shows as 0, just as it does in the feature view.
                            gridGroupAdmin.DataRows[i].Cells["Override Available Licenses"].Value = 0;
                        }

                        //end edit
                        gridGroupAdmin.DataRows[i].EndEdit();
                        gridGroupAdmin.EndInit();
                    }
                    //Position focus on the new row AppNameGroup field
                    gridGroupAdmin.CurrentCell = gridGroupAdmin.DataRows[gridGroupAdmin.DataRows.Count - 1].Cells[0];
                    // Edit mode starts on the last loaded row's first cell only when that cell is
                    // not read-only in effect.
                    if (!gridGroupAdmin.CurrentCell.IsReadOnlyAmbient)
                    {
                        gridGroupAdmin.CurrentCell.EnterEdit();
                    }

                    //rehook events
                    gridGroupAdmin.InitializingNewDataRow += new Xceed.Grid.InitializingNewDataRowEventHandler(gridGroupAdmin_InitializingNewDataRow);
                    dataRowTemplate1.CellValueChanged += new EventHandler(dataRowTemplate1_CellValueChanged);
                }
                // Sizing and the direct Resize call run even when no group rows were returned.
                GridSizeCall();
                gridGroupAdmin_Resize(sender, e);
                Cursor.Current = Cursors.Default;
            }
            catch (Exception ex)
            {
                // Any failure after the save prompt lands here as a message, and the cursor is not
                // reset on this path.
                MessageBoxEx.Show(this, ex.Message, "FENROTOR Group Admin", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
            }
        }

        //Feature And Feature Group List
        private void btnFeatureAndGroup_Click(object sender, EventArgs e)
        {
            // The shared flag is set before FeatureAndGroupCommon runs, and the same value is also
            // passed to it as an argument.
            bFilteredButton = false;
            FeatureAndGroupCommon(sender, e, false);
        }

        /// <summary>
        /// This handler mirrors btnFeatureAndGroup_Click, using the same shared routine but with
        /// the flag set to true.
        /// </summary>
        private void btnFeatureAndGroupFiltered_Click(object sender, EventArgs e)
        {
            // The flag stays true after this call until the unfiltered button sets it back to
            // false.
            bFilteredButton = true;
            FeatureAndGroupCommon(sender, e, true);
        }
        #endregion
    }
}
