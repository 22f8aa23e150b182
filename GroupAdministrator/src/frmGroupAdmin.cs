/*
 * Builds a ribbon form for administering name-to-group assignments for features, servers, users
 * and hosts in one shared Xceed grid. The constructor registers the grid license, builds the
 * designer controls and applies one style sheet to the grid. The Load handler hides and disables
 * the grid. GridVisible shows and enables it again, resets the row-entry flags and empties its
 * rows and columns so another layout can be built. GridSizeCall attaches the footer insertion row
 * and width handlers to whatever columns exist, so it belongs after columns are added. UserListBox
 * and HostListBox refill ribbon list boxes from clsGroupAdminData, and CheckDuplicationRecord
 * reads strCurrentItem to choose which cells define a duplicate.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Windows.Forms;

using DevComponents.DotNetBar;
using DevComponents.DotNetBar.SuperGrid;

using Xceed.Grid;
using Xceed.Grid.Collections;
using Xceed.Grid.Editors;
using Xceed.Editors;

namespace Group_Administrator
{
    /// <summary>
    /// Group administration form with ribbon navigation
    /// </summary>
    public partial class frmGroupAdmin : Office2007RibbonForm
	{
        #region Declarations

        /// <summary>
        /// Data-access object that supplies the list DataSets; UserListBox and HostListBox replace
        /// it with a new instance on every call, so no state carries over between refills.
        /// </summary>
        clsGroupAdminData objclsGroupAdminData;
        /// <summary>
        /// Row-entry flag that GridVisible resets to false each time the grid is rebuilt for
        /// another layout.
        /// </summary>
        bool bNewRowAddCheck;
        /// <summary>
        /// Companion flag that GridVisible also resets to false together with bNewRowAddCheck.
        /// </summary>
        bool bNewRowByCode;
        bool bExitClick;
        bool bFilteredButton;

        /// <summary>
        /// Designer-managed controls for the ribbon: one tab per item kind (feature, server, user,
        /// host), each with name and group list boxes, an IntegerInput paired with a width label,
        /// and plain, group, combined, filtered and wildcard buttons, plus the grid and its Save
        /// and Delete buttons.
        /// </summary>
        System.ComponentModel.IContainer components;
        ButtonItem buttonItem1;
        RibbonTabItem ribbonTabItem4;
        RibbonTabItem ribbonTabItem3;
        RibbonTabItem ribbonTabItem2;
        RibbonTabItem ribbonTabItem1;
        QatCustomizeItem qatCustomizeItem1;
        ButtonItem buttonItem2;
        RibbonControl ribbonControl1;
        RibbonPanel ribPanelFeature;
        RibbonBar ribBarFeature;
        ButtonItem btnFeature;
        RibbonPanel ribPanelServer;
        RibbonTabItem tabFeature;
        RibbonTabItem tabServer;
        Office2007StartButton office2007StartButton1;
        ItemContainer itemContainer1;
        ItemContainer itemContainer2;
        ItemContainer itemContainer3;
        ItemContainer itemContainer4;
        ButtonItem btnExit;
        QatCustomizeItem qatCustomizeItem2;
        ButtonItem btnFeatureAndGroup;
        ButtonItem btnFeatureGroup;
        RibbonPanel ribPanelUser;
        RibbonTabItem tabUser;
        ButtonItem buttonItem18;
        RibbonPanel ribPanelHost;
        RibbonTabItem tabHost;
        DevComponents.DotNetBar.Controls.GroupPanel grpPanelAdministrator;
        Xceed.Grid.GridControl gridGroupAdmin;
        Xceed.Grid.DataRow dataRowTemplate1;
        Xceed.Grid.ColumnManagerRow columnManagerRow1;
        System.Windows.Forms.Panel panelAdministrator;
        ButtonX btnSave;
        System.Windows.Forms.Panel GrpPanel;
        ButtonX btnDelete;
        RibbonBar ribBarServer;
        ButtonItem btnServer;
        ButtonItem btnServerGroup;
        ButtonItem btnServerAndGroup;
        RibbonBar ribBarUser;
        ButtonItem btnUser;
        ButtonItem btnUserGroup;
        ButtonItem btnUserAndGroup;
        RibbonBar ribBarHost;
        ButtonItem btnHost;
        ButtonItem btnHostGroup;
        ButtonItem btnHostAndGroup;
        ButtonItem btnHostReadFromOptionFile;
        ButtonItem btnUserReadFromOptionFile;
        ItemContainer itemContainer5;
        ItemContainer itemContainer6;
        ControlContainerItem controlContainerItem1;
        ControlContainerItem controlContainerItem2;
        ItemContainer itemContainer7;
        ControlContainerItem controlContainerItem3;
        ItemContainer itemContainer131;
        ItemContainer itemContainer132;
        ControlContainerItem controlContainerItem140;
        ControlContainerItem controlContainerItem141;
        ItemContainer itemContainer133;
        ControlContainerItem controlContainerItem142;
        RibbonPanel ribPanelFeatureAndGroup;
        RibbonBar ribBarFeatureGroup;
        LabelX lblFGWidth;
        DevComponents.Editors.IntegerInput IntInputFeatureGroup;
        System.Windows.Forms.ListBox lBoxFeatureGroup;
        ItemContainer itemContainer11;
        ItemContainer itemContainer12;
        ControlContainerItem controlContainerItem7;
        ControlContainerItem controlContainerItem8;
        ItemContainer itemContainer13;
        ControlContainerItem controlContainerItem9;
        RibbonBar ribBarFeatureName;
        LabelX lblFeatureWidth;
        DevComponents.Editors.IntegerInput IntInputFeatureName;
        System.Windows.Forms.ListBox lBoxFeatureName;
        ItemContainer itemContainer8;
        ItemContainer itemContainer9;
        ControlContainerItem controlContainerItem4;
        ControlContainerItem controlContainerItem5;
        ItemContainer itemContainer10;
        ControlContainerItem controlContainerItem6;
        RibbonTabItem tabFeatureAndGroup;
        RibbonPanel ribPanelServerAndGroupList;
        RibbonBar ribBarServerGroup;
        LabelX lblSGWidth;
        DevComponents.Editors.IntegerInput IntInputServerGroup;
        System.Windows.Forms.ListBox lBoxServerGroup;
        ItemContainer itemContainer14;
        ItemContainer itemContainer15;
        ControlContainerItem controlContainerItem10;
        ControlContainerItem controlContainerItem11;
        ItemContainer itemContainer16;
        ControlContainerItem controlContainerItem12;
        RibbonBar ribBarServerName;
        LabelX lblServerWidth;
        DevComponents.Editors.IntegerInput IntInputServerName;
        System.Windows.Forms.ListBox lBoxServerName;
        ItemContainer itemContainer17;
        ItemContainer itemContainer18;
        ControlContainerItem controlContainerItem13;
        ControlContainerItem controlContainerItem14;
        ItemContainer itemContainer19;
        ControlContainerItem controlContainerItem15;
        RibbonTabItem tabServerAndGroupList;
        RibbonPanel ribPanelHostAndGroupList;
        RibbonBar ribBarHostGroup;
        LabelX lblHGWidth;
        DevComponents.Editors.IntegerInput IntInputHostGroup;
        System.Windows.Forms.ListBox lBoxHostGroup;
        ItemContainer itemContainer26;
        ItemContainer itemContainer27;
        ControlContainerItem controlContainerItem22;
        ControlContainerItem controlContainerItem23;
        ItemContainer itemContainer28;
        ControlContainerItem controlContainerItem24;
        RibbonBar ribBarHostName;
        LabelX lblHostWidth;
        DevComponents.Editors.IntegerInput IntInputHostName;
        System.Windows.Forms.ListBox lBoxHostName;
        ItemContainer itemContainer29;
        ItemContainer itemContainer30;
        ControlContainerItem controlContainerItem25;
        ControlContainerItem controlContainerItem26;
        ItemContainer itemContainer31;
        ControlContainerItem controlContainerItem27;
        RibbonPanel ribPanelUserAndGroupList;
        RibbonBar ribBarUserGroup;
        LabelX lblUGWidth;
        DevComponents.Editors.IntegerInput IntInputUserGroup;
        System.Windows.Forms.ListBox lBoxUserGroup;
        ItemContainer itemContainer20;
        ItemContainer itemContainer21;
        ControlContainerItem controlContainerItem16;
        ControlContainerItem controlContainerItem17;
        ItemContainer itemContainer22;
        ControlContainerItem controlContainerItem18;
        RibbonBar ribBarUserName;
        LabelX lblUserWidth;
        DevComponents.Editors.IntegerInput IntInputUserName;
        System.Windows.Forms.ListBox lBoxUserName;
        ItemContainer itemContainer23;
        ItemContainer itemContainer24;
        ControlContainerItem controlContainerItem19;
        ControlContainerItem controlContainerItem20;
        ItemContainer itemContainer25;
        ControlContainerItem controlContainerItem21;
        RibbonTabItem tabUserAndGroupList;
        RibbonTabItem tabHostAndGroupList;
        RibbonBar ribBarUserRFOptionFile;
        ButtonItem btnUserListRFOptionFile;
        RibbonBar ribBarHostRFOptionFile;
        ButtonItem btnHostListRFOptionFile;
        RibbonTabItemGroup ribTabFeatureGroup;
        RibbonTabItemGroup ribTabServerGroup;
        RibbonTabItemGroup ribTabUserGroup;
        RibbonTabItemGroup ribTabHostGroup;
        ButtonItem btnWildCardFeature;
        ButtonItem btnWildCardServer;
        ButtonItem btnWildCardUser;
        ButtonItem btnWildCardHost;
        ButtonX btnWildcard;
        LabelItem labelItem1;
        ItemContainer itemContainer32;
        ButtonItem btnFeatureAndGroupFiltered;
        ItemContainer itemContainer33;
        ButtonItem btnServerAndGroupFiltered;
        ItemContainer itemContainer35;
        ButtonItem btnHostAndGroupFiltered;
        ItemContainer itemContainer34;
        ButtonItem btnUserAndGroupFiltered;
        ExpandableSplitter expandableSplitter1;

        /// <summary>
        /// Single style sheet filled by SetGridStyle and applied to gridGroupAdmin; its settings
        /// are built once for the life of the form.
        /// </summary>
        Xceed.Grid.StyleSheet styleSheet = new Xceed.Grid.StyleSheet();
        /// <summary>
        /// Each grid ComboBoxEditor below is declared next to a WinComboBox template; all are
        /// created once with the form and kept in fields so they can be reused across grid
        /// rebuilds.
        /// </summary>
        Xceed.Grid.Editors.ComboBoxEditor comboEditor = new Xceed.Grid.Editors.ComboBoxEditor();
        Xceed.Editors.WinComboBox templateComboBox = new Xceed.Editors.WinComboBox();
        Xceed.Grid.Editors.ComboBoxEditor comboEditor2 = new Xceed.Grid.Editors.ComboBoxEditor();
        Xceed.Editors.WinComboBox templateComboBox2 = new Xceed.Editors.WinComboBox();
        Xceed.Grid.Editors.ComboBoxEditor comboEditorItemType = new Xceed.Grid.Editors.ComboBoxEditor();
        Xceed.Editors.WinComboBox templateComboBoxItemType = new Xceed.Editors.WinComboBox();
        /// <summary>
        /// One insertion row instance; GridSizeCall clears the footer rows and adds this same
        /// object again, so the footer never holds more than this single insertion row.
        /// </summary>
        Xceed.Grid.InsertionRow insertionRow = new Xceed.Grid.InsertionRow();

        /// <summary>
        /// Name of the current grid layout; CheckDuplicationRecord compares it with the four
        /// wildcard names to choose its matching rule, and the Load handler resets it to empty.
        /// </summary>
        string strCurrentItem = string.Empty;

        #endregion

        #region Constructor
        /// <summary>
        /// Group administration form
        /// </summary>
        public frmGroupAdmin()
        {
            // The Xceed license key is set before InitializeComponent creates the grid control,
            // and SetGridStyle follows because it applies its style sheet to that created grid.
            Xceed.Grid.Licenser.LicenseKey = @"<XCEED_GRID_LICENSE_KEY>";
            InitializeComponent();
            SetGridStyle();

        }

        #endregion

        #region Events

        /// <summary>
        /// Puts the form in its idle state: the Feature tab is selected, and the grid is hidden
        /// with its panel and the Save and Delete buttons disabled until GridVisible turns them
        /// back on.
        /// </summary>
        private void frmGroupAdmin_Load(object sender, EventArgs e)
        {

            tabFeature.Checked = true;
            gridGroupAdmin.Visible = false;
            grpPanelAdministrator.Enabled = false;
            btnSave.Enabled = false;
            btnDelete.Enabled = false;
            strCurrentItem = string.Empty;

            // Fixed data row height of 20, matching the height GridSizeCall gives the insertion
            // row so new and existing rows line up.
            gridGroupAdmin.DataRowTemplate.Height = 20;

            // Every name and group IntegerInput on the four tabs starts at the same value, 245, so
            // all list columns open at equal settings.
            IntInputFeatureName.Value = 245;
            IntInputFeatureGroup.Value = 245;

            
            IntInputServerName.Value = 245;
            IntInputServerGroup.Value = 245;
            
            IntInputUserName.Value = 245;
            IntInputUserGroup.Value = 245;

            IntInputHostName.Value = 245;
            IntInputHostGroup.Value = 245;

            // Runs after the style sheet from the constructor, so on the OS versions it targets
            // its selection colors replace the ones SetGridStyle set.
            GroupAdminGridStyle();
        }
      
        #endregion

        #region Methods

        /// <summary>
        /// Fills the shared style sheet and applies it to the grid. Header, group-by and selector
        /// areas reuse colors and fonts assigned a few lines earlier, so the order of assignments
        /// matters: for example FixedHeader copies FixedFooter, which must already be set.
        /// </summary>
        private void SetGridStyle()
        {

            styleSheet.Grid.BorderStyle = System.Windows.Forms.BorderStyle.None;
            styleSheet.Grid.BackColor = Color.White;
            styleSheet.Grid.ForeColor = Color.Black;
            styleSheet.Grid.Font = new Font("Verdana", 8.25f);
            styleSheet.Grid.SelectionBackColor = Color.FromArgb(87, 104, 169);
            styleSheet.Grid.SelectionForeColor = Color.Black;
            styleSheet.Grid.InactiveSelectionBackColor = Color.FromArgb(176, 183, 214);
            styleSheet.Grid.InactiveSelectionForeColor = Color.Black;
            styleSheet.Grid.GridLineColor = Color.LightGray;

            styleSheet.FixedFooter.ForeColor = Color.FromArgb(23, 40, 111);
            styleSheet.FixedFooter.BackColor = Color.FromArgb(246, 246, 251);
            // Bold variant derived from the grid font, so changing the Verdana 8.25 base font also
            // changes the footer and header fonts.
            styleSheet.FixedFooter.Font = new Font(styleSheet.Grid.Font, FontStyle.Bold);

            styleSheet.FixedHeader.ForeColor = styleSheet.FixedFooter.ForeColor;
            styleSheet.FixedHeader.BackColor = styleSheet.FixedFooter.BackColor;
            styleSheet.FixedHeader.Font = styleSheet.FixedFooter.Font;

            styleSheet.GridFooter.BackColor = Color.FromArgb(246, 246, 251);  
            styleSheet.GridHeader.BackColor = styleSheet.GridFooter.BackColor;


            styleSheet.ColumnManagerRow.BackColor = Color.FromArgb(232, 233, 239);
            styleSheet.ColumnManagerRow.ForeColor = Color.FromArgb(136, 53, 1);
            styleSheet.ColumnManagerRow.Font = new Font(styleSheet.Grid.Font, FontStyle.Bold);

            // Row selector pane shares the column manager row background, so both strips of the
            // grid frame match.
            styleSheet.RowSelectorPane.BackColor = styleSheet.ColumnManagerRow.BackColor;

            styleSheet.GroupByRow.BackColor = Color.FromArgb(197, 197, 201);
            // Group-by cells copy the column manager row's colors and bold font, which makes
            // grouped column headers look like ordinary headers.
            styleSheet.GroupByRow.CellBackColor = styleSheet.ColumnManagerRow.BackColor;
            styleSheet.GroupByRow.CellForeColor = styleSheet.ColumnManagerRow.ForeColor;
            styleSheet.GroupByRow.CellFont = styleSheet.ColumnManagerRow.Font;

            styleSheet.GroupMargin.BackColor = Color.FromArgb(236, 236, 241);
            styleSheet.GroupManagerRow.BackColor = styleSheet.GroupMargin.BackColor;  

            // Even rows are tinted.
            styleSheet.DataRows.Add(new VisualGridElementStyle());
            // Two entries in DataRows make the style alternate row by row: index 0 for one row,
            // index 1 for the next, then repeating.
            styleSheet.DataRows[0].ForeColor = Color.FromArgb(23, 40, 111);
            styleSheet.DataRows[0].BackColor = Color.FromArgb(254, 235, 200);

            // Odd rows keep the grid background.
            styleSheet.DataRows.Add(new VisualGridElementStyle());
            styleSheet.DataRows[1].ForeColor = Color.FromArgb(29, 50, 139);

            // Apply style.
            gridGroupAdmin.ApplyStyleSheet(styleSheet);	
        }

        /// <summary>
        /// Prepares the grid for a new layout. It resets both row flags, enables the panel, shows
        /// the grid and the Save and Delete buttons, then clears data rows before columns so no row
        /// outlives the columns its cells belong to.
        /// </summary>
        private void GridVisible()
        {
            bNewRowAddCheck = false;
            bNewRowByCode = false;
            grpPanelAdministrator.Enabled = true;
            gridGroupAdmin.Visible = true;
            btnSave.Enabled = true;
            btnDelete.Enabled = true;
            btnDelete.Visible = true;
            gridGroupAdmin.DataRows.Clear();
            gridGroupAdmin.Columns.Clear();
        }
        
        /// <summary>
        /// Finishes a freshly built grid layout. It sets the insertion row height, swaps it back
        /// into the footer, refreshes, then subscribes column_WidthChangedGrid to WidthChanged on
        /// each column whose VisibleIndex differs from the column count. Columns must already
        /// exist, because only the ones present at this point get the handler.
        /// </summary>
        private void GridSizeCall()
        {
            insertionRow.Height = 20;
            gridGroupAdmin.FooterRows.Clear();
            gridGroupAdmin.FooterRows.Add(insertionRow);

            this.gridGroupAdmin.Refresh();

            foreach (Xceed.Grid.Column c in gridGroupAdmin.Columns)
            {
                if (c.VisibleIndex != gridGroupAdmin.Columns.Count)
                {
                    c.WidthChanged += new EventHandler(column_WidthChangedGrid);
                }
            }
        }

        /// <summary>
        /// Linear search that returns true as soon as any row's cell in the named column, converted
        /// with ToString, exactly matches strCheckValue (case-sensitive). It returns false for an
        /// empty collection.
        /// </summary>
        private bool CheckValue(DataRowList DRCollection, string strColumnName, string strCheckValue)
        {
            bool bReturn = false;

            foreach (Xceed.Grid.DataRow drCheck in DRCollection)
            {
                if (drCheck.Cells[strColumnName].Value.ToString() == strCheckValue)
                {
                    bReturn = true;
                    break;
                }
            }

            return bReturn;
        }

        /// <summary>
        /// Finds the first duplicate or conflicting pair of rows, fixes it, and returns true; it
        /// returns false only when no pair matches. Because it stops after a single change, a
        /// caller that wants every conflict resolved has to call it again until it returns false.
        /// </summary>
        private bool CheckDuplicationRecord(DataRowList DRCollection)
        {
            bool bChanged = false;

            foreach (Xceed.Grid.DataRow drCheck in DRCollection)
            {
                // The inner index starts just after drCheck, so each pair is compared once with
                // the earlier row as drCheck: for three rows the pairs are (0,1), (0,2), (1,2).
                for (int i = DRCollection.IndexOf(drCheck) + 1; i < DRCollection.Count; i++)
                {
                    Xceed.Grid.DataRow drNext = DRCollection[i];

                    // Wildcard layouts match on two cells at once, and both values must be
                    // non-null and equal case-sensitively before the later row is removed; for
                    // Feature, Server and User the key is cells 1 and 3.
                    if (strCurrentItem == "Wildcard Feature" || strCurrentItem == "Wildcard Server" || strCurrentItem == "Wildcard User" || strCurrentItem == "Wildcard Host")
                    {
                        if (strCurrentItem == "Wildcard Feature")
                        {
                            if (drNext.Cells[1].Value != null && drCheck.Cells[1].Value != null && drCheck.Cells[1].Value.ToString() == drNext.Cells[1].Value.ToString())
                            {
                                if (drNext.Cells[3].Value != null && drCheck.Cells[3].Value != null && drCheck.Cells[3].Value.ToString() == drNext.Cells[3].Value.ToString())
                                {
                                    drNext.Remove();
                                    bChanged = true;
                                }
                            }
                        }
                        else if (strCurrentItem == "Wildcard Host")
                        {
                            if (drNext.Cells[1].Value != null && drCheck.Cells[1].Value != null && drCheck.Cells[1].Value.ToString() == drNext.Cells[1].Value.ToString())
                            {
                                // The Wildcard Host layout uses cell 4 instead of cell 3 as the
                                // second key, so two host rows that share cell 1 but differ in
                                // cell 4 both stay.
                                if (drNext.Cells[4].Value != null && drCheck.Cells[4].Value != null && drCheck.Cells[4].Value.ToString() == drNext.Cells[4].Value.ToString())
                                {
                                    drNext.Remove();
                                    bChanged = true;
                                }
                            }
                        }
                        else if (strCurrentItem == "Wildcard Server")
                        {
                            if (drNext.Cells[1].Value != null && drCheck.Cells[1].Value != null && drCheck.Cells[1].Value.ToString() == drNext.Cells[1].Value.ToString())
                            {
                                if (drNext.Cells[3].Value != null && drCheck.Cells[3].Value != null && drCheck.Cells[3].Value.ToString() == drNext.Cells[3].Value.ToString())
                                {
                                    drNext.Remove();
                                    bChanged = true;
                                }
                            }
                        }
                        else
                        {
                            // Reached only for Wildcard User, the one wildcard name the earlier
                            // branches leave; it uses the same cells 1 and 3 rule.
                            if (drNext.Cells[1].Value != null && drCheck.Cells[1].Value != null && drCheck.Cells[1].Value.ToString() == drNext.Cells[1].Value.ToString())
                            {
                                if (drNext.Cells[3].Value != null && drCheck.Cells[3].Value != null && drCheck.Cells[3].Value.ToString() == drNext.Cells[3].Value.ToString())
                                {
                                    drNext.Remove();
                                    bChanged = true;
                                }
                            }
                        }
                    }
                    else
                    {
                        // Outside wildcard layouts cell 0 is the name and cell 1 its group, and
                        // the comparisons ignore case. Only the first rule that matches is
                        // applied. Example: rows [Alpha, G1] and [alpha, G2] share a name, so the
                        // second row is removed. Convert.ToString turns null into an empty string,
                        // so a null name and an empty name count as equal.
                        if (Convert.ToString(drNext.Cells[0].Value).ToLower() == Convert.ToString(drCheck.Cells[0].Value).ToLower())
                        {
                            drNext.Remove();
                            bChanged = true;
                        }
                        else if (Convert.ToString(drCheck.Cells[1].Value).ToLower() == Convert.ToString(drNext.Cells[0].Value).ToLower())
                        {
                            drCheck.Cells[1].Value = string.Empty;
                            bChanged = true;
                        }
                        else if (Convert.ToString(drCheck.Cells[0].Value).ToLower() == Convert.ToString(drNext.Cells[1].Value).ToLower())
                        {
                            drNext.Cells[1].Value = string.Empty;
                            bChanged = true;
                        }
                        else if (!string.IsNullOrEmpty(Convert.ToString(drCheck.Cells[1].Value)) && !string.IsNullOrEmpty(Convert.ToString(drNext.Cells[1].Value)) && Convert.ToString(drNext.Cells[1].Value).ToLower() == Convert.ToString(drCheck.Cells[1].Value).ToLower())
                        {
                            drNext.Cells[1].Value = string.Empty;
                            bChanged = true;
                        }
                    }

                    // Both loops stop right after a removal or edit, so iteration never continues
                    // over a row list that has just been changed.
                    if (bChanged)
                    {
                        break;
                    }
                }

                if (bChanged)
                {
                    break;
                }
            }

            return bChanged;
        }

        /// <summary>
        /// Enables the two user ribbon bars and clears both list boxes first, so repeated calls
        /// don't append duplicates. It then fills the boxes from the UserName column of the user
        /// list and the GroupName column of the group list, and passes control to
        /// UserAndUserGroupList. Each DataSet needs a table at index 0.
        /// </summary>
        private void UserListBox()
        {
            ribBarUserName.Enabled = true;
            ribBarUserGroup.Enabled = true;

            lBoxUserName.Items.Clear();
            lBoxUserGroup.Items.Clear();

            // A new data object per call, so each refill reads the lists afresh instead of reusing
            // an earlier instance.
            objclsGroupAdminData = new clsGroupAdminData();
            DataSet dsUserName = objclsGroupAdminData.GetUserList();

            if (dsUserName.Tables[0].Rows.Count > 0)
            {
                foreach (System.Data.DataRow dRow in dsUserName.Tables[0].Rows)
                {
                    lBoxUserName.Items.Add(dRow["UserName"]);

                }
            }

            DataSet dsUserGroupName = objclsGroupAdminData.GetUserGroupList();

            if (dsUserGroupName.Tables[0].Rows.Count > 0)
            {
                foreach (System.Data.DataRow dRow in dsUserGroupName.Tables[0].Rows)
                {
                    lBoxUserGroup.Items.Add(dRow["GroupName"]);

                }
            }

            UserAndUserGroupList();
        }

        /// <summary>
        /// Host counterpart of UserListBox: it enables the host bars, clears both boxes, loads
        /// HostName and HostGroupName from the first table of each DataSet, and then calls
        /// HostAndHostGroupList.
        /// </summary>
        private void HostListBox()
        {
            ribBarHostName.Enabled = true;
            ribBarHostGroup.Enabled = true;

            lBoxHostName.Items.Clear();
            lBoxHostGroup.Items.Clear();

            objclsGroupAdminData = new clsGroupAdminData();
            DataSet dsHostName = objclsGroupAdminData.GetHostList();

            if (dsHostName.Tables[0].Rows.Count > 0)
            {
                foreach (System.Data.DataRow dRow in dsHostName.Tables[0].Rows)
                {
                    lBoxHostName.Items.Add(dRow["HostName"]);

                }
            }

            DataSet dsHostGroupName = objclsGroupAdminData.GetHostGroupList();

            if (dsHostGroupName.Tables[0].Rows.Count > 0)
            {
                foreach (System.Data.DataRow dRow in dsHostGroupName.Tables[0].Rows)
                {
                    lBoxHostGroup.Items.Add(dRow["HostGroupName"]);

                }
            }

            HostAndHostGroupList();
        }

        /// <summary>
        /// Overrides the grid's selection colors with a Snow background and a blue selection style.
        /// This happens only on the NT platform with a major version other than 3, 4 or 5, so on
        /// earlier NT releases the selection colors from SetGridStyle stay in force. Any exception
        /// is shown to the user in an information message box rather than being rethrown.
        /// </summary>
        private void GroupAdminGridStyle()
        {

            try
            {
                if (Environment.OSVersion.Platform == PlatformID.Win32NT)
                {
                    if ((Environment.OSVersion.Version.Major != 3) && (Environment.OSVersion.Version.Major != 4) && (Environment.OSVersion.Version.Major != 5))
                    {
                        //Active Selection Cell or Row Colors
                        gridGroupAdmin.SelectionBackColor = System.Drawing.Color.Snow;
                        gridGroupAdmin.SelectionForeColor = System.Drawing.Color.Black;
                        gridGroupAdmin.SelectionVisualStyle.BackColor = System.Drawing.Color.Snow;
                        gridGroupAdmin.SelectionVisualStyle.ForeColor = Color.Blue;
                    }
                }
            }
            catch (Exception expMain)
            { MessageBoxEx.Show(this, expMain.Message, "FENROTOR Group Admin", MessageBoxButtons.OK, MessageBoxIcon.Information); }
        }

        #endregion
    
    }
}
