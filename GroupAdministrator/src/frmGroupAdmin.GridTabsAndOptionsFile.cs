/*
 * Event handlers of the group administration form that keep the shared grid in step with the
 * ribbon tab, the column layout and group data read from option files. A tab change first asks,
 * through DoYouWantToSave, whether pending edits should be saved, then resets the form and loads
 * the list boxes for the new tab; the panel caption it sets later selects how the option-file
 * import parses lines. The import reads a text file, joins backslash-continued group lines, splits
 * them on spaces and adds grid rows. Pending-change state lives in the shared flags
 * bNewRowAddCheck and bNewRowByCode: the row and cell handlers raise the first, and code that adds
 * rows sets the second so the new-row handler leaves the first alone. The two width handlers share
 * one layout rule and detach themselves while they set widths.
 */
using System;
using System.Data;
using System.Data.Common;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Windows.Forms;
using DevComponents.DotNetBar;
using Xceed.Grid;
using Xceed.Editors;
using Xceed.Editors.UI;
using Xceed.Utils.Themes;
using GroupAdminWildCard_DLL;


namespace Group_Administrator
{
    public partial class frmGroupAdmin : DevComponents.DotNetBar.Office2007RibbonForm
    {
        #region Private Methods |

        /// <summary>
        /// Commits any edit in progress and, when the grid holds rows for a selected item and
        /// bNewRowAddCheck is set, asks the user whether to save; a Yes calls btnSave_Click with
        /// the same sender and arguments. It is called before the tab or the grid contents change,
        /// so it must run while strCurrentItem still names the item being edited. Errors are shown
        /// in a message box instead of reaching the caller.
        /// </summary>
        private void DoYouWantToSave(object sender, EventArgs e)
        {
            // The insertion row is only closed when it is the current row and is being edited; any
            // exception from its EndEdit is ignored so the save prompt below still runs.
            InsertionRow insertionRow = this.gridGroupAdmin.CurrentRow as InsertionRow;

            if (insertionRow != null)
            {
                if (insertionRow.IsBeingEdited)
                {
                    try
                    {
                        insertionRow.EndEdit();
                    }
                    catch 
                    { 
                    }
                }
            }

            try
            {
                // Nothing is committed or asked when the grid is empty or strCurrentItem is empty,
                // as it is right after a tab change has cleared it.
                if(this.gridGroupAdmin.DataRows.Count > 0 && strCurrentItem != String.Empty)
                {
                    // Only the last data row gets EndEdit here, and then EndInit is called on the
                    // grid.
                    this.gridGroupAdmin.DataRows[this.gridGroupAdmin.DataRows.Count - 1].EndEdit();
                    this.gridGroupAdmin.EndInit();

                    // The current cell is moved within the first row, to cell 1 when it sits on
                    // cell 0 and to cell 0 otherwise, so it always leaves the cell it was on
                    // before the prompt appears.
                    if (this.gridGroupAdmin.CurrentCell == this.gridGroupAdmin.DataRows[0].Cells[0])
                    {
                        this.gridGroupAdmin.CurrentCell = this.gridGroupAdmin.DataRows[0].Cells[1];
                    }
                    else
                    {
                        this.gridGroupAdmin.CurrentCell = this.gridGroupAdmin.DataRows[0].Cells[0];
                    }

                    // bNewRowAddCheck is the pending-change flag raised by
                    // gridGroupAdmin_InitializingNewDataRow and dataRowTemplate1_CellValueChanged;
                    // this method does not clear it.
                    if (bNewRowAddCheck == true)
                    {
                        DialogResult result;

                        // A sender whose ToString equals the ButtonX type name and whose text is
                        // "Delete" gets the wording about saving first; every other sender,
                        // including the ribbon control on a tab change, gets the general question.
                        if (sender.ToString() == "DevComponents.DotNetBar.ButtonX" && (sender as ButtonX).Text == "Delete")
                        {
                            result = DevComponents.DotNetBar.MessageBoxEx.Show(this, "Do you want to save pending changes to the database first?",
                                "FENROTOR Group Admin", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1);
                        }
                        else
                        {
                            result = DevComponents.DotNetBar.MessageBoxEx.Show(this, "Do you want to save the changes?",
                                "FENROTOR Group Admin", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1);
                        }

                        // No leaves the pending edits in the grid unsaved, and the caller goes on
                        // with its own action either way.
                        if (result == DialogResult.Yes)
                        {
                            btnSave_Click(sender, e);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                DevComponents.DotNetBar.MessageBoxEx.Show(this, ex.Message, "FENROTOR Group Admin",
                    MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
            }
        }

        /// <summary>
        /// Sets bExitClick before asking the application to exit, so the flag is already true while
        /// the open forms are closing. If Application.Exit throws, ExitThread ends the message loop
        /// of the current thread instead.
        /// </summary>
        private void btnExit_Click(object sender, EventArgs e)
        {
            bExitClick = true;

            try
            {
                Application.Exit();
            }
            catch(Exception)
            {
                Application.ExitThread();
            }
        }

        /// <summary>
        /// Spreads the grid width evenly over the visible columns whenever the grid is resized.
        /// Example with a grid 634 pixels wide: 34 are taken off, leaving 600; with five columns
        /// and the last one visible each visible column gets 600 / 5 = 120, and with five columns
        /// and the last one hidden the divisor drops by two, giving 600 / 3 = 200.
        /// </summary>
        private void gridGroupAdmin_Resize(object sender, EventArgs e)
        {
            try
            {
                if (this.gridGroupAdmin.Columns != null && this.gridGroupAdmin.Columns.Count > 0)
                {
                    foreach (Xceed.Grid.Column column in this.gridGroupAdmin.Columns)
                    {
                        // Width handlers are detached first; otherwise each Width assignment below
                        // would raise WidthChanged and run column_WidthChangedGrid, which would
                        // redistribute the widths again in the middle of this loop. Removing a
                        // handler that is not attached does nothing, so this also works on the
                        // first resize.
                        column.WidthChanged -= new System.EventHandler(this.column_WidthChangedGrid);
                    }

                    int width = this.gridGroupAdmin.Size.Width;

                    // 34 pixels are taken off the grid width before splitting;
                    // column_WidthChangedGrid subtracts the same amount, so both handlers lay
                    // columns out against the same usable width.
                    width -= 34;

                    int splitColumnWidth = 0;

                    // The divisor depends only on the column count and on whether the last column
                    // is visible: all columns when it is, count minus 2 for five columns, count
                    // minus 3 for six or eight, and count minus 1 otherwise. The visibility of the
                    // other columns is not checked, so the widths add up to the usable width only
                    // when the number of visible columns matches that divisor.
                    if (this.gridGroupAdmin.Columns[this.gridGroupAdmin.Columns.Count - 1].Visible == true)
                    {
                        // Integer division drops the remainder, so a few pixels can stay unused;
                        // 600 / 7 gives 85 per column and leaves 5.
                        splitColumnWidth = width / this.gridGroupAdmin.Columns.Count;
                    }
                    else if (this.gridGroupAdmin.Columns.Count == 5)
                    {
                        splitColumnWidth = width / (this.gridGroupAdmin.Columns.Count - 2);
                    }
                    else if(this.gridGroupAdmin.Columns.Count == 6 || this.gridGroupAdmin.Columns.Count == 8)
                    {
                        splitColumnWidth = width / (this.gridGroupAdmin.Columns.Count - 3);
                    }
                    else
                    {
                        splitColumnWidth = width / (this.gridGroupAdmin.Columns.Count - 1);
                    }

                    // Only visible columns are resized; hidden ones keep whatever width they had.
                    foreach (Xceed.Grid.Column column in this.gridGroupAdmin.Columns)
                    {
                        if (column.Visible == true)
                        {
                            column.Width = splitColumnWidth;
                        }
                    }

                    // Handlers are reattached to every column, hidden ones included, so the next
                    // user drag on any column is redistributed again.
                    foreach (Xceed.Grid.Column column in this.gridGroupAdmin.Columns)
                    {
                        column.WidthChanged += new System.EventHandler(this.column_WidthChangedGrid);
                    }
                }
            }
            catch (Exception ex)
            {
                DevComponents.DotNetBar.MessageBoxEx.Show(this, ex.Message, "FENROTOR Group Admin",
                    MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
            }
        }

        /// <summary>
        /// Runs when one column's width changes: the remaining usable width is shared evenly among
        /// the other visible columns, while the changed column keeps its new width. Each divisor is
        /// one less than the matching divisor in gridGroupAdmin_Resize because the changed column
        /// is left out.
        /// </summary>
        private void column_WidthChangedGrid(object sender, EventArgs e)
        {
            try
            {
                // The sender is cast to a grid column; a sender of any other type throws, and the
                // catch shows that message.
                Xceed.Grid.Column resizedColumn = (Xceed.Grid.Column)sender;

                if (this.gridGroupAdmin.Columns != null && this.gridGroupAdmin.Columns.Count > 0)
                {
                    foreach (Xceed.Grid.Column column in this.gridGroupAdmin.Columns)
                    {
                        column.WidthChanged -= new System.EventHandler(this.column_WidthChangedGrid);
                    }

                    int width = this.gridGroupAdmin.Size.Width;

                    width -= 34;

                    // Example: a 634-pixel grid gives 600 usable pixels; if the user widens one
                    // column to 150, 450 remain, and with five columns and the last one visible
                    // each other visible column gets 450 / 4 = 112.
                    width -= resizedColumn.Width;

                    int splitColumnWidth = 0;

                    // Same case split as in gridGroupAdmin_Resize with each divisor reduced by
                    // one: count minus 1 when the last column is visible, count minus 3 for five
                    // columns, count minus 4 for six or eight, count minus 2 otherwise.
                    if (this.gridGroupAdmin.Columns[this.gridGroupAdmin.Columns.Count - 1].Visible == true)
                    {
                        splitColumnWidth = width / (this.gridGroupAdmin.Columns.Count - 1);
                    }
                    else if (this.gridGroupAdmin.Columns.Count == 5)
                    {
                        splitColumnWidth = width / (this.gridGroupAdmin.Columns.Count - 3);
                    }
                    else if (this.gridGroupAdmin.Columns.Count == 6 || this.gridGroupAdmin.Columns.Count == 8)
                    {
                        splitColumnWidth = width / (this.gridGroupAdmin.Columns.Count - 4);
                    }
                    else
                    {
                        splitColumnWidth = width / (this.gridGroupAdmin.Columns.Count - 2);
                    }

                    // The changed column is recognised by its Index and left at the width the user
                    // gave it.
                    foreach (Xceed.Grid.Column column in this.gridGroupAdmin.Columns)
                    {
                        if(column.Index != resizedColumn.Index && column.Visible == true)
                        {
                            column.Width = splitColumnWidth;
                        }
                    }

                    // Reattaching only after the loop means the Width assignments above did not
                    // re-enter this handler; the next change to any column triggers it again.
                    foreach (Xceed.Grid.Column column in this.gridGroupAdmin.Columns)
                    {
                        column.WidthChanged += new System.EventHandler(this.column_WidthChangedGrid);
                    }
                }
            }
            catch (Exception ex)
            {
                DevComponents.DotNetBar.MessageBoxEx.Show(this, ex.Message, "FENROTOR Group Admin",
                    MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
            }
        }

        /// <summary>
        /// Handles a change of ribbon tab: offers to save pending edits, resets the grid and
        /// buttons to an empty state, then fills the list boxes of the new tab from the data layer.
        /// The group panel caption set here is read later by btnHostReadFromOptionFile_Click to
        /// decide whether user or host group lines are imported.
        /// </summary>
        private void ribbonControl1_SelectedRibbonTabChanged(object sender, EventArgs e)
        {
            try
            {
                // A call with null event arguments skips the save prompt and only resets and
                // reloads the tab.
                if (e != null)
                {
                    DoYouWantToSave(sender, e);
                }

                // The reset below runs after the prompt because DoYouWantToSave still needs
                // bNewRowAddCheck and strCurrentItem from the previous tab; clearing them first
                // would make it return without asking.
                UncheckAllButtons();

                // Both flags start false for the new tab, so only new edits raise bNewRowAddCheck
                // again.
                bNewRowAddCheck = false;

                bNewRowByCode = false;

                this.gridGroupAdmin.Visible = false;

                grpPanelAdministrator.Enabled = false;

                btnSave.Enabled = false;

                btnDelete.Enabled = false;

                // Until strCurrentItem is set again, DoYouWantToSave neither commits nor asks.
                strCurrentItem = String.Empty;

                this.gridGroupAdmin.DataRowTemplate.Height = 20;

                // The tab text is the default caption; the four tabs handled below overwrite it,
                // and any other tab keeps it.
                this.grpPanelAdministrator.Text = this.ribbonControl1.SelectedRibbonTabItem.Text;

                btnUserReadFromOptionFile.Enabled = false;

                btnHostReadFromOptionFile.Enabled = false;

                // Tab names, not captions, choose the branch; a tab with none of these four names
                // only gets the reset above.
                if (this.ribbonControl1.SelectedRibbonTabItem.Name == "tabFeatureAndGroup")
                {
                    this.grpPanelAdministrator.Text = "Feature and Group List";

                    this.lBoxFeatureName.Items.Clear();

                    this.lBoxFeatureGroup.Items.Clear();

                    // A new clsGroupAdminData is created on each visit to this tab and stored in
                    // objclsGroupAdminData, replacing any earlier instance.
                    objclsGroupAdminData = new clsGroupAdminData();

                    // Only the first table of each returned DataSet is read; its AppName column
                    // fills the feature list.
                    DataSet appNameSet = objclsGroupAdminData.GetAppNameList();

                    // An empty table leaves the list box empty, and FeatureAndFeatureGroupList is
                    // still called afterwards.
                    if(appNameSet.Tables[0].Rows.Count > 0)
                    {
                        foreach(System.Data.DataRow row in appNameSet.Tables[0].Rows)
                        {
                            this.lBoxFeatureName.Items.Add(row["AppName"]);
                        }
                    }

                    DataSet appGroupSet = objclsGroupAdminData.GetAppGroupList();

                    if (appGroupSet.Tables[0].Rows.Count > 0)
                    {
                        foreach (System.Data.DataRow row in appGroupSet.Tables[0].Rows)
                        {
                            this.lBoxFeatureGroup.Items.Add(row["AppGroupName"]);
                        }
                    }

                    FeatureAndFeatureGroupList();
                }
                else if (this.ribbonControl1.SelectedRibbonTabItem.Name == "tabServerAndGroupList")
                {
                    this.grpPanelAdministrator.Text = "Server and Group List";

                    this.lBoxServerName.Items.Clear();

                    this.lBoxServerGroup.Items.Clear();

                    // Same pattern as the feature tab: a fresh data object, then the first table's
                    // ServerName and ServerGroupName columns fill the two list boxes before
                    // ServerAndServerGroupList runs.
                    objclsGroupAdminData = new clsGroupAdminData();

                    DataSet serverNameSet = objclsGroupAdminData.GetServerNameList();

                    if (serverNameSet.Tables[0].Rows.Count > 0)
                    {
                        foreach (System.Data.DataRow row in serverNameSet.Tables[0].Rows)
                        {
                            this.lBoxServerName.Items.Add(row["ServerName"]);
                        }
                    }

                    DataSet serverGroupSet = objclsGroupAdminData.GetServerGroupList();

                    if (serverGroupSet.Tables[0].Rows.Count > 0)
                    {
                        foreach (System.Data.DataRow row in serverGroupSet.Tables[0].Rows)
                        {
                            this.lBoxServerGroup.Items.Add(row["ServerGroupName"]);
                        }
                    }

                    ServerAndServerGroupList();
                }
                else if (this.ribbonControl1.SelectedRibbonTabItem.Name == "tabUserAndGroupList")
                {
                    // This caption is the exact text btnHostReadFromOptionFile_Click compares
                    // against to choose its user list mode, in which the grid is cleared before
                    // the file is read.
                    this.grpPanelAdministrator.Text = "User and Group List";

                    UserListBox();
                }
                else if (this.ribbonControl1.SelectedRibbonTabItem.Name == "tabHostAndGroupList")
                {
                    // Likewise, this caption selects the host list mode of the option-file import.
                    this.grpPanelAdministrator.Text = "Host and Group List";

                    HostListBox();
                }
            }
            catch (Exception ex)
            {
                DevComponents.DotNetBar.MessageBoxEx.Show(this, ex.Message, "FENROTOR Group Admin",
                    MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
            }
        }

        /// <summary>
        /// Imports group definitions from an OPT text file into the grid. The parsing mode comes
        /// from the group panel caption: "User" and "User and Group List" read GROUP and USER_GROUP
        /// lines, "Host" and "Host and Group List" read HOST_GROUP lines, and any other caption
        /// reads the file but adds nothing. In the single-word modes the first column title picks
        /// group rows or member rows; in the list modes each member becomes a group and member pair
        /// row.
        /// </summary>
        private void btnHostReadFromOptionFile_Click(object sender, EventArgs e)
        {
            // Pending edits are offered for saving before the grid is changed; this call sits
            // outside the try, and DoYouWantToSave handles its own errors.
            DoYouWantToSave(sender, e);

            try
            {
                OpenFileDialog fileDialog = new OpenFileDialog();

                string filepath = string.Empty;

                string line = string.Empty;

                // The whole file is read into fileLines first, because a group line continued with
                // backslashes needs to look ahead at the lines after it.
                System.Collections.ArrayList fileLines = new System.Collections.ArrayList();

                string[] tokens;

                int lineIndex = 0; 

                #region Open OPT File

                try
                {
                    fileDialog.DereferenceLinks = true;

                    fileDialog.Filter = @"OPT files|*.OPT";

                    // filepath is still empty here, so the dialog opens with no file name filled
                    // in.
                    fileDialog.FileName = filepath;

                    if (fileDialog.ShowDialog().Equals(DialogResult.OK))
                    {
                        Cursor.Current = Cursors.WaitCursor;

                        // While bNewRowByCode is true, rows added below do not raise
                        // bNewRowAddCheck through gridGroupAdmin_InitializingNewDataRow.
                        bNewRowByCode = true;

                        #region Read OPT File

                        if (fileDialog.FileName != string.Empty)
                        {
                            filepath = fileDialog.FileName;

                            StreamReader reader = new StreamReader(filepath);

                            line = "";

                            // line starts as an empty string so the loop is entered; ReadLine
                            // returns null at end of file, which ends the loop without adding null
                            // to the list.
                            while (line != null)
                            {
                                line = reader.ReadLine();

                                if (line != null)
                                {
                                    fileLines.Add(line);
                                }
                            }

                            reader.Close();

                            // An empty file leaves the grid unchanged.
                            if (fileLines.Count > 0)
                            {
                                // Only the two list modes clear the grid and lock the ribbon bars
                                // and Delete, so the grid shows just what the file contains; in
                                // the "User" and "Host" modes new rows are added after the
                                // existing ones.
                                if (this.grpPanelAdministrator.Text == "User and Group List")
                                {
                                    this.ribBarUserName.Enabled = false;

                                    this.ribBarUserGroup.Enabled = false;

                                    this.btnDelete.Enabled = false;

                                    this.gridGroupAdmin.DataRows.Clear();
                                }
                                else if (this.grpPanelAdministrator.Text == "Host and Group List")
                                {
                                    this.ribBarHostName.Enabled = false;

                                    this.ribBarHostGroup.Enabled = false;

                                    this.btnDelete.Enabled = false;

                                    this.gridGroupAdmin.DataRows.Clear();
                                }

                                lineIndex = 0;

                                // Captions are compared as exact strings, so any change to the
                                // captions set in ribbonControl1_SelectedRibbonTabChanged must be
                                // matched here.
                                if (this.grpPanelAdministrator.Text == "User" || this.grpPanelAdministrator.Text == "User and Group List")
                                {
                                    while (lineIndex < fileLines.Count)
                                    {
                                        line = string.Empty;

                                        line = fileLines[lineIndex].ToString();

                                        // Blank and whitespace-only lines are skipped.
                                        if (line.Trim() != string.Empty)
                                        {
                                            // Only lines that begin with the keyword followed by a
                                            // space are read; the length tests keep Substring from
                                            // throwing on shorter lines. Other lines, including
                                            // keyword lines with leading spaces, are ignored.
                                            if ((line.Length >= 6 && line.Substring(0, 6) == "GROUP ") ||
                                               (line.Length >= 11 && line.Substring(0, 11) == "USER_GROUP "))
                                            {
                                                // A space followed by a backslash marks a line
                                                // continued on the following lines. Example: "GROUP
                                                // dev ann \", "bob \", "cy" join into "GROUP dev ann
                                                // bob  cy" once backslashes are removed; splitting
                                                // on single spaces yields empty tokens between the
                                                // double spaces, and the Trim checks further down
                                                // skip them.
                                                if (line.Contains(" \\"))
                                                {
                                                    string lineAppend = line;

                                                    // Every backslash on the line is removed, not only
                                                    // the trailing one.
                                                    lineAppend = lineAppend.Replace("\\", "");

                                                    lineIndex++;

                                                    // Joining goes on while the next line contains a
                                                    // backslash anywhere in it and stops at the first
                                                    // line without one.
                                                    while (lineIndex < fileLines.Count && fileLines[lineIndex].ToString().Contains("\\"))
                                                    {
                                                        lineAppend = lineAppend + " " + fileLines[lineIndex].ToString();

                                                        lineAppend = lineAppend.Replace("\\", "");

                                                        lineIndex++;
                                                    }

                                                    // After this, lineIndex points at the last joined line,
                                                    // or past the end when the file ends in a
                                                    // continuation. The lineIndex++ at the end of the outer
                                                    // loop then moves past the whole group, so its
                                                    // member lines are not read again as lines of their
                                                    // own.
                                                    if (lineIndex < fileLines.Count)
                                                        lineAppend = lineAppend + " " + fileLines[lineIndex].ToString();

                                                    // Double quotes are removed only from joined lines;
                                                    // a single-line group keeps any quotes inside its
                                                    // tokens.
                                                    lineAppend = lineAppend.Replace("\"","");

                                                    line = lineAppend;
                                                }

                                                // After trimming, tokens[0] is the keyword,
                                                // tokens[1] the group name and tokens[2] onward the
                                                // members.
                                                line = line.Trim();

                                                // Only the space character separates tokens; tabs
                                                // stay inside a token, and consecutive spaces give
                                                // empty tokens.
                                                tokens = line.Split(Convert.ToChar(" "));

                                                if (this.grpPanelAdministrator.Text == "User")
                                                {
                                                    if (this.gridGroupAdmin.Columns[0].Title == "User Group Name")
                                                    {
                                                        // A line holding only the keyword has no tokens[1];
                                                        // the resulting exception ends the import, keeps the
                                                        // rows already added and is shown by the outer
                                                        // handler. An empty tokens[1], from two spaces after
                                                        // the keyword, skips the line.
                                                        if (tokens[1].Trim() != string.Empty)
                                                        {
                                                            // A group row is added only when CheckValue returns
                                                            // false for this name and the "User Group Name"
                                                            // column.
                                                            if (!CheckValue(this.gridGroupAdmin.DataRows, "User Group Name", tokens[1]))
                                                            {
                                                                // Each new row gets its own BeginInit and EndInit
                                                                // pair, and its cells are filled between BeginEdit
                                                                // and EndEdit on the last data row, which the code
                                                                // treats as the row AddNew has just created.
                                                                this.gridGroupAdmin.BeginInit();

                                                                this.gridGroupAdmin.DataRows.AddNew();

                                                                this.gridGroupAdmin.DataRows[this.gridGroupAdmin.DataRows.Count - 1].BeginEdit();

                                                                this.gridGroupAdmin.DataRows[this.gridGroupAdmin.DataRows.Count - 1].Cells["User Group Name"].Value = tokens[1];

                                                                this.gridGroupAdmin.DataRows[this.gridGroupAdmin.DataRows.Count - 1].Cells["User Group Description"].Value = String.Empty;

                                                                // New group rows start with an empty description and
                                                                // an override value of 0.
                                                                this.gridGroupAdmin.DataRows[this.gridGroupAdmin.DataRows.Count - 1].Cells["Override Available Licenses"].Value = 0;

                                                                this.gridGroupAdmin.DataRows[this.gridGroupAdmin.DataRows.Count - 1].EndEdit();

                                                                this.gridGroupAdmin.EndInit();
                                                            }
                                                        }
                                                    }
                                                    else if (this.gridGroupAdmin.Columns[0].Title == "User Name")
                                                    {
                                                        // In member mode every non-empty token from index 2
                                                        // on becomes its own user row, again only when
                                                        // CheckValue returns false for it.
                                                        for (int tokenIndex = 2; tokenIndex < tokens.Length; tokenIndex++)
                                                        {
                                                            if (tokens[tokenIndex].Trim() != string.Empty)
                                                            {
                                                                if (!CheckValue(this.gridGroupAdmin.DataRows, "User Name", tokens[tokenIndex]))
                                                                {
                                                                    this.gridGroupAdmin.BeginInit();

                                                                    this.gridGroupAdmin.DataRows.AddNew();

                                                                    this.gridGroupAdmin.DataRows[this.gridGroupAdmin.DataRows.Count - 1].BeginEdit();

                                                                    this.gridGroupAdmin.DataRows[this.gridGroupAdmin.DataRows.Count - 1].Cells["User Name"].Value = tokens[tokenIndex];

                                                                    this.gridGroupAdmin.DataRows[this.gridGroupAdmin.DataRows.Count - 1].Cells["User Description1"].Value = String.Empty;

                                                                    this.gridGroupAdmin.DataRows[this.gridGroupAdmin.DataRows.Count - 1].Cells["User Description2"].Value = String.Empty;

                                                                    this.gridGroupAdmin.DataRows[this.gridGroupAdmin.DataRows.Count - 1].Cells["User Description3"].Value = String.Empty;

                                                                    this.gridGroupAdmin.DataRows[this.gridGroupAdmin.DataRows.Count - 1].EndEdit();

                                                                    this.gridGroupAdmin.EndInit();
                                                                }
                                                            }
                                                        }
                                                    }
                                                }
                                                else if (this.grpPanelAdministrator.Text == "User and Group List")
                                                {
                                                    // List mode adds one row per non-empty member,
                                                    // paired with the group name in tokens[1]. No
                                                    // CheckValue runs here, so a member listed twice in
                                                    // one group, or in two groups, gets a row each time.
                                                    if (tokens[1].Trim() != string.Empty)
                                                    {
                                                        for (int tokenIndex = 2; tokenIndex < tokens.Length; tokenIndex++)
                                                        {
                                                            if (tokens[tokenIndex].Trim() != string.Empty)
                                                            {
                                                                this.gridGroupAdmin.BeginInit();

                                                                this.gridGroupAdmin.DataRows.AddNew();

                                                                this.gridGroupAdmin.DataRows[this.gridGroupAdmin.DataRows.Count - 1].BeginEdit();

                                                                // Both cells are set read-only on imported rows, so
                                                                // an imported pair cannot be edited in place in the
                                                                // grid.
                                                                this.gridGroupAdmin.DataRows[this.gridGroupAdmin.DataRows.Count - 1].Cells["User Name"].ReadOnly = true;

                                                                this.gridGroupAdmin.DataRows[this.gridGroupAdmin.DataRows.Count - 1].Cells["User Name"].Value = tokens[tokenIndex];

                                                                this.gridGroupAdmin.DataRows[this.gridGroupAdmin.DataRows.Count - 1].Cells["User Group Name"].ReadOnly = true;

                                                                this.gridGroupAdmin.DataRows[this.gridGroupAdmin.DataRows.Count - 1].Cells["User Group Name"].Value = tokens[1];

                                                                this.gridGroupAdmin.DataRows[this.gridGroupAdmin.DataRows.Count - 1].EndEdit();

                                                                this.gridGroupAdmin.EndInit();
                                                            }
                                                        }
                                                    }
                                                }
                                            }
                                        }

                                        lineIndex++;
                                    }
                                }
                                else if (this.grpPanelAdministrator.Text == "Host" || this.grpPanelAdministrator.Text == "Host and Group List")
                                {
                                    while (lineIndex < fileLines.Count)
                                    {
                                        line = string.Empty;

                                        line = fileLines[lineIndex].ToString();

                                        if (line.Trim() != string.Empty)
                                        {
                                            // Host mode mirrors the user branch above, but reads
                                            // only HOST_GROUP lines and fills the host columns.
                                            if (line.Length >= 11 && line.Substring(0, 11) == "HOST_GROUP ")
                                            {
                                                if (line.Contains(" \\"))
                                                {
                                                    string lineAppend = line;

                                                    lineAppend = lineAppend.Replace("\\", "");

                                                    lineIndex++;

                                                    while (lineIndex < fileLines.Count && fileLines[lineIndex].ToString().Contains("\\"))
                                                    {
                                                        lineAppend = lineAppend + " " + fileLines[lineIndex].ToString();

                                                        lineAppend = lineAppend.Replace("\\", "");

                                                        lineIndex++;
                                                    }

                                                    // The appended line is the first one without a
                                                    // backslash and is taken as the group's last piece;
                                                    // when the file ends inside a continuation nothing
                                                    // more is added.
                                                    if (lineIndex < fileLines.Count)
                                                        lineAppend = lineAppend + " " + fileLines[lineIndex].ToString();

                                                    lineAppend = lineAppend.Replace("\"","");

                                                    line = lineAppend;
                                                }

                                                line = line.Trim();

                                                tokens = line.Split(Convert.ToChar(" "));

                                                if (this.grpPanelAdministrator.Text == "Host")
                                                {
                                                    // With "Host Group Name" as the first column title
                                                    // each line adds at most one host group row; with
                                                    // "Host Name" each member token can add a host row.
                                                    if (this.gridGroupAdmin.Columns[0].Title == "Host Group Name")
                                                    {
                                                        if (tokens[1].Trim() != string.Empty)
                                                        {
                                                            if (!CheckValue(this.gridGroupAdmin.DataRows, "Host Group Name", tokens[1]))
                                                            {
                                                                this.gridGroupAdmin.BeginInit();

                                                                this.gridGroupAdmin.DataRows.AddNew();

                                                                this.gridGroupAdmin.DataRows[this.gridGroupAdmin.DataRows.Count - 1].BeginEdit();

                                                                this.gridGroupAdmin.DataRows[this.gridGroupAdmin.DataRows.Count - 1].Cells["Host Group Name"].Value = tokens[1];

                                                                this.gridGroupAdmin.DataRows[this.gridGroupAdmin.DataRows.Count - 1].Cells["Host Group Description"].Value = String.Empty;

                                                                this.gridGroupAdmin.DataRows[this.gridGroupAdmin.DataRows.Count - 1].Cells["Override Available Licenses"].Value = 0;

                                                                this.gridGroupAdmin.DataRows[this.gridGroupAdmin.DataRows.Count - 1].EndEdit();

                                                                this.gridGroupAdmin.EndInit();
                                                            }
                                                        }
                                                    }
                                                    else if (this.gridGroupAdmin.Columns[0].Title == "Host Name")
                                                    {
                                                        for (int tokenIndex = 2; tokenIndex < tokens.Length; tokenIndex++)
                                                        {
                                                            if (tokens[tokenIndex].Trim() != string.Empty)
                                                            {
                                                                if (!CheckValue(this.gridGroupAdmin.DataRows, "Host Name", tokens[tokenIndex]))
                                                                {
                                                                    this.gridGroupAdmin.BeginInit();

                                                                    this.gridGroupAdmin.DataRows.AddNew();

                                                                    this.gridGroupAdmin.DataRows[this.gridGroupAdmin.DataRows.Count - 1].BeginEdit();

                                                                    this.gridGroupAdmin.DataRows[this.gridGroupAdmin.DataRows.Count - 1].Cells["Host Name"].Value = tokens[tokenIndex];

                                                                    // Host rows have two description cells, both set to
                                                                    // an empty string on import.
                                                                    this.gridGroupAdmin.DataRows[this.gridGroupAdmin.DataRows.Count - 1].Cells["Host Description1"].Value = String.Empty;

                                                                    this.gridGroupAdmin.DataRows[this.gridGroupAdmin.DataRows.Count - 1].Cells["Host Description2"].Value = String.Empty;

                                                                    this.gridGroupAdmin.DataRows[this.gridGroupAdmin.DataRows.Count - 1].EndEdit();

                                                                    this.gridGroupAdmin.EndInit();
                                                                }
                                                            }
                                                        }
                                                    }
                                                }
                                                else if (this.grpPanelAdministrator.Text == "Host and Group List")
                                                {
                                                    // As in user list mode, no CheckValue runs, so
                                                    // repeated members give repeated rows.
                                                    if (tokens[1].Trim() != string.Empty)
                                                    {
                                                        for (int tokenIndex = 2; tokenIndex < tokens.Length; tokenIndex++)
                                                        {
                                                            if (tokens[tokenIndex].Trim() != string.Empty)
                                                            {
                                                                this.gridGroupAdmin.BeginInit();

                                                                this.gridGroupAdmin.DataRows.AddNew();

                                                                this.gridGroupAdmin.DataRows[this.gridGroupAdmin.DataRows.Count - 1].BeginEdit();

                                                                this.gridGroupAdmin.DataRows[this.gridGroupAdmin.DataRows.Count - 1].Cells["Host Name"].ReadOnly = true;

                                                                this.gridGroupAdmin.DataRows[this.gridGroupAdmin.DataRows.Count - 1].Cells["Host Name"].Value = tokens[tokenIndex];

                                                                this.gridGroupAdmin.DataRows[this.gridGroupAdmin.DataRows.Count - 1].Cells["Host Group Name"].ReadOnly = true;

                                                                this.gridGroupAdmin.DataRows[this.gridGroupAdmin.DataRows.Count - 1].Cells["Host Group Name"].Value = tokens[1];

                                                                this.gridGroupAdmin.DataRows[this.gridGroupAdmin.DataRows.Count - 1].EndEdit();

                                                                this.gridGroupAdmin.EndInit();
                                                            }
                                                        }
                                                    }
                                                }
                                            }
                                        }

                                        lineIndex++;
                                    }
                                }
                            }
                        }
                        #endregion
                    }
                }
                catch (ArgumentOutOfRangeException ex)
                {
                    // Each of these catch clauses rethrows to the outer catch below, which resets
                    // the form state and shows the message.
                    throw ex;
                }
                catch (IOException ex)
                {
                    throw ex;
                }
                catch (Exception ex)
                {
                    throw ex;
                }

                // The cursor and bNewRowByCode are reset here when no exception leaves the block
                // above. The catch clauses rethrow to the outer handler, which resets them too and
                // shows the message.
                Cursor.Current = Cursors.Default;

                bNewRowByCode = false;

                #endregion
            }
            catch (Exception ex)
            {
                // On any error the wait cursor and bNewRowByCode are reset before the message, so
                // rows the user starts later raise bNewRowAddCheck again.
                Cursor.Current = Cursors.Default;

                bNewRowByCode = false;

                DevComponents.DotNetBar.MessageBoxEx.Show(this, ex.Message, "FENROTOR Group Admin",
                    MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
            }
        }

        /// <summary>
        /// Raised when the grid starts a new data row. A row begun while bNewRowByCode is false
        /// marks the grid as changed through bNewRowAddCheck, which later makes DoYouWantToSave
        /// ask; rows added by the import while bNewRowByCode is true leave the flag as it is.
        /// </summary>
        private void gridGroupAdmin_InitializingNewDataRow(object sender, InitializingNewDataRowEventArgs e)
        {
            if (bNewRowByCode == false)
            {
                bNewRowAddCheck = true;

                // EndInit and Refresh run only for rows begun while bNewRowByCode is false,
                // closing grid initialisation and redrawing the grid.
                this.gridGroupAdmin.EndInit();

                this.gridGroupAdmin.Refresh();
            }
        }

        /// <summary>
        /// Handles CellValueChanged of dataRowTemplate1. For the four wildcard items a value in the
        /// "Wildcard" column must contain "*" or "?"; any other value is cleared after a warning.
        /// Every change, including one that was just cleared, ends with bNewRowAddCheck set unless
        /// an exception is caught, and bNewRowByCode is not consulted.
        /// </summary>
        private void dataRowTemplate1_CellValueChanged(object sender, EventArgs e)
        {
            try
            {
                if (strCurrentItem == "Wildcard Feature" || strCurrentItem == "Wildcard Server"
                    || strCurrentItem == "Wildcard User" || strCurrentItem == "Wildcard Host")
                {
                    // The test reads the grid's current cell, not the sender. Example: "ab*" and
                    // "a?c" pass, "abc" is rejected. A null current-cell value makes ToString
                    // throw, and the catch shows that message instead.
                    if (this.gridGroupAdmin.CurrentCell != null && this.gridGroupAdmin.CurrentCell.ParentColumn.Title == "Wildcard" &&
                        !this.gridGroupAdmin.CurrentCell.Value.ToString().Contains("*") &&
                        !this.gridGroupAdmin.CurrentCell.Value.ToString().Contains("?"))
                    {
                        DevComponents.DotNetBar.MessageBoxEx.Show(this, "Please enter valid wildcard value.",
                                    "FENROTOR Group Admin", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);

                        // The handler is detached while the cell is cleared, so writing the empty
                        // string does not re-enter it and warn a second time about the now-empty
                        // value.
                        this.dataRowTemplate1.CellValueChanged -= new System.EventHandler(this.dataRowTemplate1_CellValueChanged);

                        this.gridGroupAdmin.CurrentCell.Value = String.Empty;

                        this.dataRowTemplate1.CellValueChanged += new System.EventHandler(this.dataRowTemplate1_CellValueChanged);
                    }
                }

                bNewRowAddCheck = true;
            }
            catch (Exception ex)
            {
                DevComponents.DotNetBar.MessageBoxEx.Show(this, ex.Message, "FENROTOR Group Admin",
                    MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
            }
        }

        #endregion
    }
}
