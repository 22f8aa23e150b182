/*
 * Saves the admin grid's rows, or the list-box selections on the pairing tabs, to the database for
 * the view that strCurrentItem names. btnSave_Click checks the panel and the grid, and for most
 * views removes duplicate rows first. It then opens one connection and runs a single switch
 * branch, which sends each qualifying row or selection pair to a clsGroupAdminData method inside
 * one transaction. After a commit, most branches reload their view through the matching button
 * handler or list builder and clear bNewRowAddCheck. The " Hidden" columns hold the values sent on
 * the last save; they are refreshed as rows go out and restored from a snapshot if anything
 * throws.
 */
using System;
using System.Data;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;
using System.IO;
using System.IO.Compression;
using Microsoft.Practices.EnterpriseLibrary.Data;
using Microsoft.Practices.EnterpriseLibrary.Data.Sql;
using System.Data.Common;
using System.Data.SqlClient;
using Microsoft.Practices.EnterpriseLibrary.Common.Configuration;
using Microsoft.Win32;
using DevComponents.DotNetBar;
using DevComponents.DotNetBar.Controls;
using Xceed.Grid;
using System.Data.OleDb;
using System.Data.SqlTypes;

namespace Group_Administrator
{
	public partial class frmGroupAdmin : Office2007RibbonForm
	{
		/// <summary>
		/// Handles the Save button and is also called directly with other senders. The sender's
		/// string form decides whether the view is reloaded afterwards. One sender may be the text
		/// "Read from Options File"; another may be a ButtonX whose Text is "Delete".
		/// </summary>
		private void btnSave_Click(object sender, System.EventArgs e)
		{
			// The hidden cells as they were before the save; a failed save puts them back, since
			// its rollback leaves the database with the names they held.
			List<KeyValuePair<Xceed.Grid.Cell, object>> lstHiddenCells = new List<KeyValuePair<Xceed.Grid.Cell, object>>();
			// Every exception raised below, including ones rethrown after a rollback, ends in the
			// single catch at the bottom of this method.
			try
			{
				// When the panel is disabled or the grid is hidden, the method does nothing at
				// all: no save and no message.
				if (grpPanelAdministrator.Enabled && gridGroupAdmin.Visible)
				{
					// Every save path needs at least one grid row, even the list-box tabs that
					// save selections rather than rows. With no rows, the else branch only shows a
					// message.
					if (gridGroupAdmin.DataRows.Count > 0)
					{
						// The duplicate check is skipped for the four pairing views, the four list
						// tabs and a single space. Because && short-circuits,
						// CheckDuplicationRecord is not called at all for them. For any other
						// view, a true result means duplicates were removed and this save stops so
						// the user can see the grid first.
						if ((strCurrentItem != "Feature and Group") && (strCurrentItem != "Server and Group") && (strCurrentItem != "User and Group") && (strCurrentItem != "Host and Group") && (strCurrentItem != "tabFeatureAndGroup") && (strCurrentItem != "tabServerAndGroupList") && (strCurrentItem != "tabUserAndGroupList") && (strCurrentItem != "tabHostAndGroupList") && (strCurrentItem != " ") && CheckDuplicationRecord(gridGroupAdmin.DataRows))
						{
							// The message is informational only; nothing has been written to the
							// database at this point.
							DevComponents.DotNetBar.MessageBoxEx.Show(this, "Duplicate value(s) removed.", "FENROTOR Group Admin", MessageBoxButtons.OK, MessageBoxIcon.Information);

							// The row and cell counts are checked again before selecting, so
							// setting CurrentCell never indexes an empty row set or a row with no
							// cells.
							this.gridGroupAdmin.CanSelect = true;
							if (this.gridGroupAdmin.DataRows.Count > 0 && this.gridGroupAdmin.DataRows[0].Cells.Count > 0)
								this.gridGroupAdmin.CurrentCell = this.gridGroupAdmin.DataRows[0].Cells[0];
							// Returning here happens before the wait cursor is set and before any
							// connection is made, so there is nothing to reset or close.
							return;
						}

						// A fresh data-access object is created on every save. All the Add/Update
						// calls below go through it, with the same Database and the branch's
						// transaction.
						objclsGroupAdminData = new clsGroupAdminData();
						// The wait cursor is put back only at the end of the normal path. An
						// exception skips that reset.
						Cursor.Current = Cursors.WaitCursor;

						// CreateDatabase with no name resolves the default database from the
						// Enterprise Library configuration. A missing or broken configuration
						// throws here, before any snapshot is taken.
						Database db = DatabaseFactory.CreateDatabase();
						db.CreateConnection();
						// The using block disposes this connection when the switch ends, whether
						// or not an exception escapes. Every branch's transaction is begun on this
						// connection.
						using (DbConnection conn = db.CreateConnection())
						{
							// The connection is opened before the hidden-cell snapshot is taken.
							// If opening fails, the snapshot list stays empty and the grid is
							// unchanged anyway.
							conn.Open();
							// All grid rows are scanned, not just the ones a branch will send.
							// Every column whose title ends in " Hidden" is recorded with its
							// current value, so any of them can be restored.
							foreach (Xceed.Grid.DataRow row in gridGroupAdmin.DataRows)
								foreach (Xceed.Grid.Cell cell in row.Cells)
									if (cell.ParentColumn.Title.EndsWith(" Hidden")) lstHiddenCells.Add(new KeyValuePair<Xceed.Grid.Cell, object>(cell, cell.Value));
							// A value of strCurrentItem that matches no case saves nothing,
							// triggers no reload and leaves bNewRowAddCheck as it was.
							switch (strCurrentItem)
							{
								#region "Save Feature"

								case "Feature":
									// Each view gets its own transaction on the shared connection,
									// and Commit runs only after every row is sent. An exception
									// on any row rolls back all rows of this save and goes on to
									// the outer message box, so the reload below is skipped and
									// the grid keeps the user's edits.
									DbTransaction xTransFeature = conn.BeginTransaction();
									// The catch below rolls back and rethrows. The partial
									// hidden-cell updates made so far are therefore undone by the
									// outer catch, not here.
									try
									{
										// Rows are sent in grid order. One failing row aborts the
										// rest of the loop.
										foreach (Xceed.Grid.DataRow row in gridGroupAdmin.DataRows)
										{
											// A row whose Feature Name is null or only whitespace
											// is skipped. It is not sent and its hidden cell is
											// not touched.
											if ((row.Cells["Feature Name"].Value != null) && (row.Cells["Feature Name"].Value.ToString().Trim() != string.Empty))
											{
												// The previous name and the description both default
												// to empty strings when their cells are null.
												string strHiddenValue = string.Empty;
												string strDescription = string.Empty;

												if (row.Cells["Feature Name Hidden"].Value != null)
													strHiddenValue = row.Cells["Feature Name Hidden"].Value.ToString().Trim();

												if (row.Cells["Feature Description"].Value != null)
													strDescription = row.Cells["Feature Description"].Value.ToString().Trim();

												// The trimmed new name goes out together with the
												// trimmed previous name held in the hidden cell.
												// Convert.ToInt32 turns a null licence cell into 0,
												// but throws on a non-numeric string, which rolls
												// back the whole save. Example: Hidden "Alpha" and
												// Feature Name " Beta " sends "Beta" with "Alpha".
												objclsGroupAdminData.AddUpdateAppName(db, xTransFeature, row.Cells["Feature Name"].Value.ToString().Trim(), strDescription, Convert.ToInt32(row.Cells["Override Available Licenses"].Value), strHiddenValue);
												// Once the row's call returns, its hidden cell takes
												// the trimmed new name, so the next save sends
												// "Beta" as the previous value. This runs before
												// Commit, which is why the outer catch needs the
												// snapshot to undo it.
												row.Cells["Feature Name Hidden"].Value = row.Cells["Feature Name"].Value.ToString().Trim();
											}
										}
										// Commit runs only after the loop finishes. With no
										// qualifying rows, an empty transaction is committed.
										xTransFeature.Commit();
									}
									catch
									{ xTransFeature.Rollback(); throw; }
									// The reload happens unless the sender is the options-file
									// text, or a ButtonX whose Text is "Delete". For example, a
									// ButtonX labelled "Save" reloads the feature view and a
									// Delete button does not.
									if (sender.ToString() != "Read from Options File")
									{
										// For a sender whose string form is not the ButtonX type
										// name, the first operand is already true and the as-cast
										// is never evaluated.
										if ((sender.ToString() != "DevComponents.DotNetBar.ButtonX") || ((sender.ToString() == "DevComponents.DotNetBar.ButtonX") && ((sender as DevComponents.DotNetBar.ButtonX).Text != "Delete")))
										{
											// The view is reloaded by calling the Feature button's
											// handler with the same sender and null event
											// arguments.
											btnFeature_Click(sender, null);
										}
									}
									// The new-row flag is cleared after every committed save; a
									// rolled-back one leaves it set.
									bNewRowAddCheck = false;

									#endregion

									break;

								#region "Save Feature Group"

								// This case follows the same pattern as Feature: one transaction,
								// the previous name taken from the hidden cell, the hidden cell
								// refreshed per row, then a reload.
								case "Feature Group":
									DbTransaction xTransFeatureGroup = conn.BeginTransaction();
									try
									{
										foreach (Xceed.Grid.DataRow row in gridGroupAdmin.DataRows)
										{
											// Only rows with a non-blank group name are sent;
											// blank ones are left untouched.
											if ((row.Cells["Feature Group Name"].Value != null) && (row.Cells["Feature Group Name"].Value.ToString().Trim() != string.Empty))
											{
												string strGpNameHiddenVal = string.Empty;
												string strDescription = string.Empty;

												if (row.Cells["Feature Group Name Hidden"].Value != null)
													strGpNameHiddenVal = row.Cells["Feature Group Name Hidden"].Value.ToString().Trim();

												if (row.Cells["Feature Group Description"].Value != null)
													strDescription = row.Cells["Feature Group Description"].Value.ToString().Trim();

												// The licence override goes through Convert.ToInt32,
												// so null becomes 0 and non-numeric text aborts and
												// rolls back the save.
												objclsGroupAdminData.AddUpdateAppGroupName(db, xTransFeatureGroup, row.Cells["Feature Group Name"].Value.ToString().Trim(), strDescription, Convert.ToInt32(row.Cells["Override Available Licenses"].Value), strGpNameHiddenVal);
												// This is refreshed only after the call for that row
												// succeeds, so a failed row keeps the hidden name it
												// had.
												row.Cells["Feature Group Name Hidden"].Value = row.Cells["Feature Group Name"].Value.ToString().Trim();
											}
										}
										// All group rows become visible to other connections
										// together, or none do.
										xTransFeatureGroup.Commit();
									}
									catch { xTransFeatureGroup.Rollback(); throw; }
									if (sender.ToString() != "Read from Options File")
									{
										if ((sender.ToString() != "DevComponents.DotNetBar.ButtonX") || ((sender.ToString() == "DevComponents.DotNetBar.ButtonX") && ((sender as DevComponents.DotNetBar.ButtonX).Text != "Delete")))
										{
											// The group view is reloaded with the same sender; it
											// is skipped for the options-file and Delete senders.
											btnFeatureGroup_Click(sender, null);
										}
									}
									bNewRowAddCheck = false;

									#endregion

									break;

								#region "Save Feature and Group"

								// These two strings are declared outside the loop and reassigned
								// on every row, so no value carries over from one row to the next.
								case "Feature and Group":
									string strFeatureGroupName = string.Empty;
									string strFeatureGroupHidden = string.Empty;

									DbTransaction xTransAppAndGroup = conn.BeginTransaction();
									try
									{
										foreach (Xceed.Grid.DataRow row in gridGroupAdmin.DataRows)
										{
											// Only a null Feature Name skips a row here. A blank
											// name is still trimmed and sent, unlike the
											// single-name views.
											if (row.Cells["Feature Name"].Value != null)
											{
												// A null group becomes an empty string; otherwise
												// the trimmed text is used, which may be "None".
												if (row.Cells["Feature Group Name"].Value == null) strFeatureGroupName = string.Empty;
												else strFeatureGroupName = row.Cells["Feature Group Name"].Value.ToString().Trim();

												// The hidden cell gives the group this feature was
												// last saved with, or empty when the cell is null.
												if (row.Cells["Feature Group Name Hidden"].Value == null) strFeatureGroupHidden = string.Empty;
												else strFeatureGroupHidden = row.Cells["Feature Group Name Hidden"].Value.ToString().Trim();

												// Each row sends the feature, its current group and
												// its previously saved group to the junction call.
												objclsGroupAdminData.AddUpdateAppGroupsJunction(db, xTransAppAndGroup, row.Cells["Feature Name"].Value.ToString().Trim(), strFeatureGroupName, strFeatureGroupHidden);

												// A null group or the literal "None" clears the
												// hidden cell. Example: group "None" leaves hidden
												// "", so the next save sends an empty previous
												// group. Group "G1" stores "G1" instead.
												if ((row.Cells["Feature Group Name"].Value == null) || (row.Cells["Feature Group Name"].Value.ToString().Trim() == "None"))
													row.Cells["Feature Group Name Hidden"].Value = string.Empty;
												else
													row.Cells["Feature Group Name Hidden"].Value = row.Cells["Feature Group Name"].Value.ToString().Trim();
											}
										}

										// Commit comes after every row, so a failure on any row
										// undoes the junction changes already made for earlier
										// rows.
										xTransAppAndGroup.Commit();
									}
									catch { xTransAppAndGroup.Rollback(); throw; }
									if (sender.ToString() != "Read from Options File")
									{
										if ((sender.ToString() != "DevComponents.DotNetBar.ButtonX") || ((sender.ToString() == "DevComponents.DotNetBar.ButtonX") && ((sender as DevComponents.DotNetBar.ButtonX).Text != "Delete")))
										{
											// bFilteredButton picks between the filtered and
											// unfiltered reload of the pairing view.
											if (bFilteredButton)
												btnFeatureAndGroupFiltered_Click(sender, null);
											else
												btnFeatureAndGroup_Click(sender, null);
										}
									}
									bNewRowAddCheck = false;

									#endregion

									break;

								#region "Save Wildcard Feature"

								// Wildcard rows go through the same AddWildcardFeatureList call as
								// the other wildcard views. Here the item type is the fixed
								// "Feature".
								case "Wildcard Feature":
									DbTransaction xTransAppWildCard = conn.BeginTransaction();
									try
									{
										foreach (Xceed.Grid.DataRow row in gridGroupAdmin.DataRows)
										{
											// A row is sent only when both the Wildcard text and
											// the Item Group are non-null and non-blank. A row
											// with only one of them filled is skipped.
											if ((row.Cells["Wildcard"].Value != null) && (row.Cells["Wildcard"].Value.ToString().Trim() != string.Empty) && (row.Cells["Item Group"].Value != null) && (row.Cells["Item Group"].Value.ToString().Trim() != string.Empty))
											{
												// Both previous values default to empty strings when
												// their hidden cells are null.
												string strWildcardHidden = string.Empty;
												string strItemGroupHidden = string.Empty;

												if (row.Cells["Wildcard Hidden"].Value != null)
													strWildcardHidden = row.Cells["Wildcard Hidden"].Value.ToString().Trim();
												if (row.Cells["Item Group Hidden"].Value != null)
													strItemGroupHidden = row.Cells["Item Group Hidden"].Value.ToString().Trim();

												// The last argument, the previous item type, is
												// always empty for this view. Unlike the name views,
												// the hidden cells are not refreshed after sending,
												// so they keep their old values until the reload.
												objclsGroupAdminData.AddWildcardFeatureList(db, xTransAppWildCard, "Feature", row.Cells["Wildcard"].Value.ToString().Trim(), row.Cells["Item Group"].Value.ToString().Trim(), strItemGroupHidden, strWildcardHidden, string.Empty);
											}
										}
										// With no qualifying rows, an empty transaction is
										// committed and the reload still runs.
										xTransAppWildCard.Commit();
									}
									catch { xTransAppWildCard.Rollback(); throw; }
									if (sender.ToString() != "Read from Options File")
									{
										if ((sender.ToString() != "DevComponents.DotNetBar.ButtonX") || ((sender.ToString() == "DevComponents.DotNetBar.ButtonX") && ((sender as DevComponents.DotNetBar.ButtonX).Text != "Delete")))
										{
											// Reloading the wildcard view is the only point where
											// its hidden cells can pick up the saved values.
											btnWildCardFeature_Click(sender, null);
										}
									}
									bNewRowAddCheck = false;

									#endregion

									break;

								#region "Save Feature and Group List"

								// This tab saves the cross pairs of two list-box selections rather
								// than grid rows. It still needs a non-empty grid to get past the
								// checks above.
								case "tabFeatureAndGroup":
									// The transaction is begun only when both list boxes have at
									// least one selected item. Otherwise nothing is written.
									if ((lBoxFeatureName.SelectedItems.Count > 0) && (lBoxFeatureGroup.SelectedItems.Count > 0))
									{
										DbTransaction xTransListBox = conn.BeginTransaction();
										try
										{
											// Every selected feature is paired with every selected
											// group. Example: 2 features and 3 groups make 6
											// junction calls, each with an empty previous group.
											foreach (string strSelectedFeatureName in lBoxFeatureName.SelectedItems)
												foreach (string strSelectedFeatureGroup in lBoxFeatureGroup.SelectedItems)
													objclsGroupAdminData.AddUpdateAppGroupsJunction(db, xTransListBox, strSelectedFeatureName, strSelectedFeatureGroup, string.Empty);
											// All pairs are committed together; one failing pair
											// rolls back every pair.
											xTransListBox.Commit();
										}
										catch { xTransListBox.Rollback(); throw; }
									}
									// The lists are rebuilt even when nothing was selected, but not
									// when the save rolled back.
									FeatureAndFeatureGroupList();
									// Unlike the grid views, the sender is never checked here, so
									// even the options-file and Delete senders rebuild the lists.
									bNewRowAddCheck = false;

									#endregion

									break;

								#region "Save Server"

								// Server names are saved the same way as features: one
								// transaction, the old name taken from the hidden cell and the
								// hidden cell refreshed per row.
								case "Server":
									DbTransaction xTransServer = conn.BeginTransaction();
									try
									{
										foreach (Xceed.Grid.DataRow row in gridGroupAdmin.DataRows)
										{
											// Rows whose Server Name is null or blank are skipped
											// and keep their hidden values.
											if ((row.Cells["Server Name"].Value != null) && (row.Cells["Server Name"].Value.ToString().Trim() != string.Empty))
											{
												string strHiddenValue = string.Empty;
												string strDescription = string.Empty;

												if (row.Cells["Server Name Hidden"].Value != null)
													strHiddenValue = row.Cells["Server Name Hidden"].Value.ToString().Trim();

												if (row.Cells["Server Description"].Value != null)
													strDescription = row.Cells["Server Description"].Value.ToString().Trim();

												// Example: Hidden "S1" and Server Name "S2" sends
												// "S2" with previous "S1". A null licence cell
												// becomes 0.
												objclsGroupAdminData.AddUpdateServerName(db, xTransServer, row.Cells["Server Name"].Value.ToString().Trim(), strDescription, Convert.ToInt32(row.Cells["Override Available Licenses"].Value), strHiddenValue);
												// The trimmed name is stored as the new previous
												// value only after the row's call succeeds.
												row.Cells["Server Name Hidden"].Value = row.Cells["Server Name"].Value.ToString().Trim();
											}
										}
										// Commit follows the last row; an exception anywhere above
										// rolls back all server rows.
										xTransServer.Commit();
									}
									catch { xTransServer.Rollback(); throw; }
									if (sender.ToString() != "Read from Options File")
									{
										if ((sender.ToString() != "DevComponents.DotNetBar.ButtonX") || ((sender.ToString() == "DevComponents.DotNetBar.ButtonX") && ((sender as DevComponents.DotNetBar.ButtonX).Text != "Delete")))
										{
											// The server view reloads unless the sender is the
											// options-file text or the Delete ButtonX.
											btnServer_Click(sender, null);
										}
									}
									bNewRowAddCheck = false;

									#endregion

									break;

								#region "Save Server Group"
								// Server groups are saved like feature groups, each on its own
								// transaction from this shared connection.
								case "Server Group":
									DbTransaction xTransSrvGp = conn.BeginTransaction();

									try
									{
										foreach (Xceed.Grid.DataRow row in gridGroupAdmin.DataRows)
										{
											// Blank or null group names are not sent.
											if ((row.Cells["Server Group Name"].Value != null) && (row.Cells["Server Group Name"].Value.ToString().Trim() != string.Empty))
											{
												string strGpNameHiddenVal = string.Empty;
												string strDescription = string.Empty;

												if (row.Cells["Server Group Name Hidden"].Value != null)
													strGpNameHiddenVal = row.Cells["Server Group Name Hidden"].Value.ToString().Trim();

												if (row.Cells["Server Group Description"].Value != null)
													strDescription = row.Cells["Server Group Description"].Value.ToString().Trim();

												// The previous group name rides along from the
												// hidden cell, empty when that cell is null.
												objclsGroupAdminData.AddUpdateServerGroupName(db, xTransSrvGp, row.Cells["Server Group Name"].Value.ToString().Trim(), strDescription, Convert.ToInt32(row.Cells["Override Available Licenses"].Value), strGpNameHiddenVal);
												// The refreshed hidden value lets a second save
												// without a reload send the right previous name.
												row.Cells["Server Group Name Hidden"].Value = row.Cells["Server Group Name"].Value.ToString().Trim();
											}
										}
										// All server-group rows are committed at once.
										xTransSrvGp.Commit();
									}
									catch { xTransSrvGp.Rollback(); throw; }
									if (sender.ToString() != "Read from Options File")
									{
										if ((sender.ToString() != "DevComponents.DotNetBar.ButtonX") || ((sender.ToString() == "DevComponents.DotNetBar.ButtonX") && ((sender as DevComponents.DotNetBar.ButtonX).Text != "Delete")))
										{
											// The reload is skipped for the options-file and
											// Delete senders.
											btnServerGroup_Click(sender, null);
										}
									}
									bNewRowAddCheck = false;

									#endregion

									break;

								#region "Save Server and Group"
								// These strings are reassigned on every qualifying row and never
								// carry a value from one row to the next.
								case "Server and Group":
									string strSrvGpName = string.Empty;
									string strHidden = string.Empty;

									DbTransaction xTransSrvAndGp = conn.BeginTransaction();
									try
									{
										foreach (Xceed.Grid.DataRow row in gridGroupAdmin.DataRows)
										{
											// Only a null Server Name skips a row; blank names are
											// still sent.
											if (row.Cells["Server Name"].Value != null)
											{
												// A null group becomes empty; "None" is passed
												// through as text.
												if (row.Cells["Server Group Name"].Value == null) strSrvGpName = string.Empty;
												else strSrvGpName = row.Cells["Server Group Name"].Value.ToString().Trim();

												if (row.Cells["Server Group Name Hidden"].Value == null) strHidden = string.Empty;
												else strHidden = row.Cells["Server Group Name Hidden"].Value.ToString().Trim();

												// Each server is sent with its current and its last
												// saved group.
												objclsGroupAdminData.AddUpdateServerGroupsJunction(db, xTransSrvAndGp, row.Cells["Server Name"].Value.ToString().Trim(), strSrvGpName, strHidden);

												// Example: group "None" or null gives hidden "".
												// Group "SG2" gives hidden "SG2", which is then the
												// previous group on the next save.
												if ((row.Cells["Server Group Name"].Value == null) || (row.Cells["Server Group Name"].Value.ToString().Trim() == "None"))
													row.Cells["Server Group Name Hidden"].Value = string.Empty;
												else
													row.Cells["Server Group Name Hidden"].Value = row.Cells["Server Group Name"].Value.ToString().Trim();
											}
										}

										// Commit only after all rows, so the junction updates
										// succeed or fail as a whole.
										xTransSrvAndGp.Commit();
									}
									catch { xTransSrvAndGp.Rollback(); throw; }
									if (sender.ToString() != "Read from Options File")
									{
										if ((sender.ToString() != "DevComponents.DotNetBar.ButtonX") || ((sender.ToString() == "DevComponents.DotNetBar.ButtonX") && ((sender as DevComponents.DotNetBar.ButtonX).Text != "Delete")))
										{
											// The filtered or unfiltered pairing reload follows
											// bFilteredButton.
											if (bFilteredButton)
												btnServerAndGroupFiltered_Click(sender, null);
											else
												btnServerAndGroup_Click(sender, null);
										}
									}
									bNewRowAddCheck = false;

									#endregion

									break;

								#region "Save Wildcard Server"

								// Server wildcards differ from the feature ones only in the fixed
								// "Server" type argument.
								case "Wildcard Server":
									DbTransaction xTransSrvWildCard = conn.BeginTransaction();

									try
									{
										foreach (Xceed.Grid.DataRow row in gridGroupAdmin.DataRows)
										{
											// Both Wildcard and Item Group must be non-blank for a
											// row to be sent.
											if ((row.Cells["Wildcard"].Value != null) && (row.Cells["Wildcard"].Value.ToString().Trim() != string.Empty) && (row.Cells["Item Group"].Value != null) && (row.Cells["Item Group"].Value.ToString().Trim() != string.Empty))
											{
												string strWildcardHidden = string.Empty;
												string strItemGroupHidden = string.Empty;

												if (row.Cells["Wildcard Hidden"].Value != null)
													strWildcardHidden = row.Cells["Wildcard Hidden"].Value.ToString().Trim();

												if (row.Cells["Item Group Hidden"].Value != null)
													strItemGroupHidden = row.Cells["Item Group Hidden"].Value.ToString().Trim();
												// The previous item type is passed as empty. Neither
												// hidden cell is refreshed here, so they change only
												// on reload.
												objclsGroupAdminData.AddWildcardFeatureList(db, xTransSrvWildCard, "Server", row.Cells["Wildcard"].Value.ToString().Trim(), row.Cells["Item Group"].Value.ToString().Trim(), strItemGroupHidden, strWildcardHidden, string.Empty);

											}
										}
										// An empty set of qualifying rows commits an empty
										// transaction.
										xTransSrvWildCard.Commit();
									}
									catch { xTransSrvWildCard.Rollback(); throw; }
									if (sender.ToString() != "Read from Options File")
									{
										if ((sender.ToString() != "DevComponents.DotNetBar.ButtonX") || ((sender.ToString() == "DevComponents.DotNetBar.ButtonX") && ((sender as DevComponents.DotNetBar.ButtonX).Text != "Delete")))
										{
											// The wildcard server view reloads for every sender
											// except the options-file text and the Delete ButtonX.
											btnWildCardServer_Click(sender, null);
										}
									}
									bNewRowAddCheck = false;

									#endregion

									break;

								#region "Save Server and Group List"

								// As on the feature list tab, nothing is written unless both
								// server lists have selections.
								case "tabServerAndGroupList":
									if ((lBoxServerName.SelectedItems.Count > 0) && (lBoxServerGroup.SelectedItems.Count > 0))
									{
										DbTransaction xTransSrvListBox = conn.BeginTransaction();
										try
										{
											// The full cross product of the selected servers and
											// groups is sent, each pair with an empty previous
											// group.
											foreach (string strSelectedServerName in lBoxServerName.SelectedItems)
												foreach (string strSelectedServerGroup in lBoxServerGroup.SelectedItems)
													objclsGroupAdminData.AddUpdateServerGroupsJunction(db, xTransSrvListBox, strSelectedServerName, strSelectedServerGroup, string.Empty);
											// The pairs are committed together or rolled back
											// together.
											xTransSrvListBox.Commit();
										}
										catch { xTransSrvListBox.Rollback(); throw; }
									}
									// The lists are rebuilt whether or not anything was selected.
									ServerAndServerGroupList();
									bNewRowAddCheck = false;

									#endregion

									break;

								#region "Save User"
								// User rows carry three descriptions and no licence override.
								case "User":
									DbTransaction xTransUsrName = conn.BeginTransaction();
									try
									{
										foreach (Xceed.Grid.DataRow row in gridGroupAdmin.DataRows)
										{
											// Rows with a null or blank User Name are skipped.
											if ((row.Cells["User Name"].Value != null) && (row.Cells["User Name"].Value.ToString().Trim() != string.Empty))
											{
												string strDescriptionOne = string.Empty;
												string strDescriptionTwo = string.Empty;
												string strDescriptionThree = string.Empty;
												string strHiddenValue = string.Empty;
												// The user name and all descriptions default to
												// empty strings, so null cells never reach ToString.
												string strUserName = string.Empty;

												if (row.Cells["User Name"].Value != null)
													strUserName = row.Cells["User Name"].Value.ToString().Trim();

												if (row.Cells["User Name Hidden"].Value != null)
													strHiddenValue = row.Cells["User Name Hidden"].Value.ToString().Trim();

												if (row.Cells["User Description1"].Value != null)
													strDescriptionOne = row.Cells["User Description1"].Value.ToString().Trim();

												if (row.Cells["User Description2"].Value != null)
													strDescriptionTwo = row.Cells["User Description2"].Value.ToString().Trim();

												if (row.Cells["User Description3"].Value != null)
													strDescriptionThree = row.Cells["User Description3"].Value.ToString().Trim();


												// The trimmed name is sent with the previous name
												// from the hidden cell, empty when that cell is
												// null.
												objclsGroupAdminData.AddUpdateUserName(db, xTransUsrName, strUserName, strDescriptionOne, strDescriptionTwo, strDescriptionThree, strHiddenValue);
												// The hidden user name is updated only after the
												// row's call succeeds.
												row.Cells["User Name Hidden"].Value = row.Cells["User Name"].Value.ToString().Trim();
											}
										}
										// All user rows commit at once.
										xTransUsrName.Commit();
									}
									catch { xTransUsrName.Rollback(); throw; }
									// Unlike most views, the reload happens only when the sender's
									// string form is the ButtonX type name and its Text is not
									// "Delete". So the options-file sender and any other
									// non-ButtonX sender get no reload here.
									if ((sender.ToString() == "DevComponents.DotNetBar.ButtonX") && ((sender as DevComponents.DotNetBar.ButtonX).Text != "Delete"))
									{
										btnUser_Click(sender, null);
									}
									bNewRowAddCheck = false;

									#endregion

									break;

								#region "Save User Group"
								// User groups follow the group pattern: the previous name comes
								// from the hidden cell and the licence override goes through
								// Convert.ToInt32.
								case "User Group":
									DbTransaction xTransUserGp = conn.BeginTransaction();
									try
									{
										foreach (Xceed.Grid.DataRow row in gridGroupAdmin.DataRows)
										{
											// Null or blank group names are not sent.
											if ((row.Cells["User Group Name"].Value != null) && (row.Cells["User Group Name"].Value.ToString().Trim() != string.Empty))
											{
												string strDescription = string.Empty;
												string strHiddenValue = string.Empty;

												if (row.Cells["User Group Name Hidden"].Value != null)
													strHiddenValue = row.Cells["User Group Name Hidden"].Value.ToString().Trim();

												if (row.Cells["User Group Description"].Value != null)
													strDescription = row.Cells["User Group Description"].Value.ToString().Trim();

												// A null licence cell becomes 0; text that is not a
												// number throws and rolls back every user-group row.
												objclsGroupAdminData.AddUpdateUserGroupName(db, xTransUserGp, row.Cells["User Group Name"].Value.ToString().Trim(), strDescription, Convert.ToInt32(row.Cells["Override Available Licenses"].Value), strHiddenValue);
												// The new name becomes the previous name for the
												// next save.
												row.Cells["User Group Name Hidden"].Value = row.Cells["User Group Name"].Value.ToString().Trim();
											}
										}
										xTransUserGp.Commit();
									}
									catch { xTransUserGp.Rollback(); throw; }
									if (sender.ToString() != "Read from Options File")
									{
										if ((sender.ToString() != "DevComponents.DotNetBar.ButtonX") || ((sender.ToString() == "DevComponents.DotNetBar.ButtonX") && ((sender as DevComponents.DotNetBar.ButtonX).Text != "Delete")))
										{
											// The user-group view reloads unless the sender is the
											// options-file text or the Delete ButtonX.
											btnUserGroup_Click(sender, null);
										}
									}
									bNewRowAddCheck = false;

									#endregion

									break;

								#region "Save User and Group"
								// These two strings hold the current row's group and its
								// previously saved group, and are reset on every row.
								case "User and Group":
									string strUsrGpName = string.Empty;
									string strHiddenGroupName = string.Empty;

									DbTransaction xTransUsrAndGp = conn.BeginTransaction();
									try
									{
										foreach (Xceed.Grid.DataRow row in gridGroupAdmin.DataRows)
										{
											// Only a null User Name skips the row.
											if (row.Cells["User Name"].Value != null)
											{
												if (row.Cells["User Group Name"].Value == null) strUsrGpName = string.Empty;
												else strUsrGpName = row.Cells["User Group Name"].Value.ToString().Trim();

												if (row.Cells["User Group Name Hidden"].Value == null) strHiddenGroupName = string.Empty;
												else strHiddenGroupName = row.Cells["User Group Name Hidden"].Value.ToString().Trim();

												// The junction call gets the user, the current group
												// and the last saved group.
												objclsGroupAdminData.AddUpdateUserNameGroupJunction(db, xTransUsrAndGp, row.Cells["User Name"].Value.ToString().Trim(), strUsrGpName, strHiddenGroupName);

												// A null group or "None" clears the hidden cell to
												// "". Any other group name is kept as the next
												// previous value.
												if ((row.Cells["User Group Name"].Value == null) || (row.Cells["User Group Name"].Value.ToString().Trim() == "None"))
													row.Cells["User Group Name Hidden"].Value = string.Empty;
												else
													row.Cells["User Group Name Hidden"].Value = row.Cells["User Group Name"].Value.ToString().Trim();
											}
										}

										// All user-to-group changes commit together.
										xTransUsrAndGp.Commit();
									}
									catch { xTransUsrAndGp.Rollback(); throw; }
									if (sender.ToString() != "Read from Options File")
									{
										if ((sender.ToString() != "DevComponents.DotNetBar.ButtonX") || ((sender.ToString() == "DevComponents.DotNetBar.ButtonX") && ((sender as DevComponents.DotNetBar.ButtonX).Text != "Delete")))
										{
											// bFilteredButton chooses the filtered or unfiltered
											// user pairing reload.
											if (bFilteredButton)
												btnUserAndGroupFiltered_Click(sender, null);
											else
												btnUserAndGroup_Click(sender, null);
										}
									}
									bNewRowAddCheck = false;

									#endregion

									break;

								#region "Save Wildcard User"

								// User wildcards are sent with the fixed "User" type and an empty
								// previous type.
								case "Wildcard User":
									DbTransaction xTransUserWildCard = conn.BeginTransaction();

									try
									{
										foreach (Xceed.Grid.DataRow row in gridGroupAdmin.DataRows)
										{
											// Rows missing either the wildcard text or the item
											// group are skipped.
											if ((row.Cells["Wildcard"].Value != null) && (row.Cells["Wildcard"].Value.ToString().Trim() != string.Empty) && (row.Cells["Item Group"].Value != null) && (row.Cells["Item Group"].Value.ToString().Trim() != string.Empty))
											{
												string strWildcardHidden = string.Empty;
												string strItemGroupHidden = string.Empty;

												if (row.Cells["Wildcard Hidden"].Value != null)
													strWildcardHidden = row.Cells["Wildcard Hidden"].Value.ToString().Trim();

												if (row.Cells["Item Group Hidden"].Value != null)
													strItemGroupHidden = row.Cells["Item Group Hidden"].Value.ToString().Trim();

												// The hidden cells are not refreshed after this
												// call; only the reload updates them.
												objclsGroupAdminData.AddWildcardFeatureList(db, xTransUserWildCard, "User", row.Cells["Wildcard"].Value.ToString().Trim(), row.Cells["Item Group"].Value.ToString().Trim(), strItemGroupHidden, strWildcardHidden, string.Empty);

											}
										}
										// With no qualifying rows, an empty transaction still
										// commits.
										xTransUserWildCard.Commit();
									}
									catch { xTransUserWildCard.Rollback(); throw; }
									if (sender.ToString() != "Read from Options File")
									{
										if ((sender.ToString() != "DevComponents.DotNetBar.ButtonX") || ((sender.ToString() == "DevComponents.DotNetBar.ButtonX") && ((sender as DevComponents.DotNetBar.ButtonX).Text != "Delete")))
										{
											// The reload is skipped for the options-file and
											// Delete senders.
											btnWildCardUser_Click(sender, null);
										}
									}
									bNewRowAddCheck = false;

									#endregion

									break;

								#region "Save User and Group List"

								// This tab always begins a transaction and then takes at most one
								// of two paths. If neither path applies, it commits an empty
								// transaction.
								case "tabUserAndGroupList":

									DbTransaction xTransUserListBox = conn.BeginTransaction();
									try
									{

										// Path one needs both ribbon bars enabled and at least one
										// selection in each list. Each selected user is then
										// paired with each selected group; for example, 3 users
										// and 2 groups make 6 calls.
										if (ribBarUserName.Enabled && lBoxUserName.SelectedItems.Count > 0 && ribBarUserGroup.Enabled && lBoxUserGroup.SelectedItems.Count > 0)
										{
											foreach (string strSelectedUserName in lBoxUserName.SelectedItems)
												foreach (string strSelectedUserGroup in lBoxUserGroup.SelectedItems)
													objclsGroupAdminData.AddUpdateUserNameGroupJunction(db, xTransUserListBox, strSelectedUserName, strSelectedUserGroup, string.Empty);

										}
										else if (!ribBarUserName.Enabled && !ribBarUserGroup.Enabled
											&& gridGroupAdmin.DataRows.Count > 0)
										{
											// Path two needs both ribbon bars disabled and at
											// least one grid row. Each grid row with a non-null
											// User Name is sent with its group, or an empty string
											// when the group is null.
											string strSelectedUserGrp = string.Empty;
											foreach (Xceed.Grid.DataRow row in gridGroupAdmin.DataRows)
											{
												if (row.Cells["User Name"].Value != null)
												{
													if (row.Cells["User Group Name"].Value == null) strSelectedUserGrp = string.Empty;
													else strSelectedUserGrp = row.Cells["User Group Name"].Value.ToString().Trim();

													// This path uses AddUpdateUserOptionFileData with no
													// previous group, rather than the junction call.
													objclsGroupAdminData.AddUpdateUserOptionFileData(db, xTransUserListBox, row.Cells["User Name"].Value.ToString().Trim(), strSelectedUserGrp);
												}
											}
											// The Delete button is enabled and shown after the
											// rows are sent, before the commit.
											btnDelete.Enabled = true;
											btnDelete.Visible = true;
										}

										// The commit covers whichever path ran; both paths share
										// this one transaction.
										xTransUserListBox.Commit();

									}
									catch
									{
										xTransUserListBox.Rollback();
										throw;
									}
									// The user list boxes are rebuilt after a commit whatever the
									// sender. A rollback skips this call.
									UserListBox();
									bNewRowAddCheck = false;
									#endregion

									break;

								#region "Save Host"
								// Host rows carry a name, two descriptions and IPv4 and IPv6
								// addresses, each address with its own hidden previous value.
								case "Host":
									DbTransaction xTransHostName = conn.BeginTransaction();
									try
									{
										foreach (Xceed.Grid.DataRow row in gridGroupAdmin.DataRows)
										{
											// Rows with a null or blank Host Name are skipped.
											if ((row.Cells["Host Name"].Value != null) && (row.Cells["Host Name"].Value.ToString().Trim() != string.Empty))
											{
												string strDescriptionOne = string.Empty;
												string strDescriptionTwo = string.Empty;
												string strHostIPv4 = string.Empty;
												string strHostIPv6 = string.Empty;
												string strHiddenValue = string.Empty;
												string strHostName = string.Empty;
												string strHostIPv4Hidden = string.Empty;
												// All eight strings default to empty, so any null
												// cell is sent as an empty string.
												string strHostIPv6Hidden = string.Empty;

												if (row.Cells["Host Name"].Value != null)
												{
													strHostName = row.Cells["Host Name"].Value.ToString().Trim();
												}
												if (row.Cells["Host Name Hidden"].Value != null)
												{
													strHiddenValue = row.Cells["Host Name Hidden"].Value.ToString().Trim();
												}
												if (row.Cells["Host Description1"].Value != null)
												{
													strDescriptionOne = row.Cells["Host Description1"].Value.ToString().Trim();
												}
												if (row.Cells["Host Description2"].Value != null)
												{
													strDescriptionTwo = row.Cells["Host Description2"].Value.ToString().Trim();
												}
												if (row.Cells["Host IPv4 Hidden"].Value != null)
												{
													strHostIPv4Hidden = row.Cells["Host IPv4 Hidden"].Value.ToString().Trim();
												}

												if (row.Cells["Host IPv4"].Value != null)
												{
													strHostIPv4 = row.Cells["Host IPv4"].Value.ToString().Trim();
												}
												if (row.Cells["Host IPv6 Hidden"].Value != null)
												{
													strHostIPv6Hidden = row.Cells["Host IPv6 Hidden"].Value.ToString().Trim();
												}

												if (row.Cells["Host IPv6"].Value != null)
												{
													strHostIPv6 = row.Cells["Host IPv6"].Value.ToString().Trim();
												}

												// The current and previous name, IPv4 and IPv6 are
												// all sent together so the data layer gets both
												// sides of each change.
												objclsGroupAdminData.AddUpdateHostName(db, xTransHostName, strHostName, strDescriptionOne, strDescriptionTwo, strHostIPv4, strHostIPv6, strHiddenValue, strHostIPv4Hidden, strHostIPv6Hidden);
												// Only the hidden host name is refreshed after
												// sending. The IPv4 and IPv6 hidden cells keep their
												// earlier values until the view reloads.
												row.Cells["Host Name Hidden"].Value = row.Cells["Host Name"].Value.ToString().Trim();
											}
										}
										// All host rows commit at once; a failure on any row rolls
										// them all back.
										xTransHostName.Commit();
									}
									catch { xTransHostName.Rollback(); throw; }
									if (sender.ToString() != "Read from Options File")
									{
										if ((sender.ToString() != "DevComponents.DotNetBar.ButtonX") || ((sender.ToString() == "DevComponents.DotNetBar.ButtonX") && ((sender as DevComponents.DotNetBar.ButtonX).Text != "Delete")))
										{
											// The host view reloads unless the sender is the
											// options-file text or the Delete ButtonX.
											btnHost_Click(sender, null);
										}
									}
									bNewRowAddCheck = false;

									#endregion

									break;

								#region "Save Host Group"
								// Host groups are saved like the other group views, with the
								// licence override converted through Convert.ToInt32.
								case "Host Group":
									DbTransaction xTransHostGp = conn.BeginTransaction();

									try
									{
										foreach (Xceed.Grid.DataRow row in gridGroupAdmin.DataRows)
										{
											// Null or blank host-group names are skipped.
											if ((row.Cells["Host Group Name"].Value != null) && (row.Cells["Host Group Name"].Value.ToString().Trim() != string.Empty))
											{
												string strDescription = string.Empty;
												string strHiddenHostGroupName = string.Empty;

												if (row.Cells["Host Group Name Hidden"].Value != null)
													strHiddenHostGroupName = row.Cells["Host Group Name Hidden"].Value.ToString().Trim();

												if (row.Cells["Host Group Description"].Value != null)
													strDescription = row.Cells["Host Group Description"].Value.ToString().Trim();

												// A null licence cell becomes 0; non-numeric text
												// throws and rolls back the whole host-group save.
												objclsGroupAdminData.AddUpdateUserHostGroupName(db, xTransHostGp, row.Cells["Host Group Name"].Value.ToString().Trim(), strDescription, Convert.ToInt32(row.Cells["Override Available Licenses"].Value), strHiddenHostGroupName);
												// The new name becomes the previous name for the
												// next save.
												row.Cells["Host Group Name Hidden"].Value = row.Cells["Host Group Name"].Value.ToString().Trim();
											}
										}
										xTransHostGp.Commit();
									}
									catch { xTransHostGp.Rollback(); throw; }
									if (sender.ToString() != "Read from Options File")
									{
										if ((sender.ToString() != "DevComponents.DotNetBar.ButtonX") || ((sender.ToString() == "DevComponents.DotNetBar.ButtonX") && ((sender as DevComponents.DotNetBar.ButtonX).Text != "Delete")))
										{
											// The host-group view reloads unless the sender is the
											// options-file text or the Delete ButtonX.
											btnHostGroup_Click(sender, null);
										}
									}
									bNewRowAddCheck = false;

									#endregion

									break;

								#region "Save Host and Group"
								// These strings are reset for every row, so each row's host and
								// group are paired on their own.
								case "Host and Group":
									string strHostGp = string.Empty;
									string strHostGroupHidden = string.Empty;

									DbTransaction xTransHostAndGp = conn.BeginTransaction();

									try
									{
										foreach (Xceed.Grid.DataRow row in gridGroupAdmin.DataRows)
										{
											// Only a null Host Name skips the row.
											if (row.Cells["Host Name"].Value != null)
											{
												if (row.Cells["Host Group Name"].Value == null) strHostGp = string.Empty;
												else strHostGp = row.Cells["Host Group Name"].Value.ToString().Trim();

												if (row.Cells["Host Group Name Hidden"].Value == null) strHostGroupHidden = string.Empty;
												else strHostGroupHidden = row.Cells["Host Group Name Hidden"].Value.ToString().Trim();

												// Each host is sent with its current group and its
												// last saved group.
												objclsGroupAdminData.AddUpdateUserNameHostGroupJunction(db, xTransHostAndGp, row.Cells["Host Name"].Value.ToString().Trim(), strHostGp, strHostGroupHidden);

												// A null group or "None" clears the hidden cell. For
												// example, "HG1" is stored so that it becomes the
												// previous group on the next save.
												if ((row.Cells["Host Group Name"].Value == null) || (row.Cells["Host Group Name"].Value.ToString().Trim() == "None"))
													row.Cells["Host Group Name Hidden"].Value = string.Empty;
												else
													row.Cells["Host Group Name Hidden"].Value = row.Cells["Host Group Name"].Value.ToString().Trim();
											}
										}

										// All host-to-group changes commit as one transaction.
										xTransHostAndGp.Commit();
									}
									catch { xTransHostAndGp.Rollback(); throw; }
									if (sender.ToString() != "Read from Options File")
									{
										if ((sender.ToString() != "DevComponents.DotNetBar.ButtonX") || ((sender.ToString() == "DevComponents.DotNetBar.ButtonX") && ((sender as DevComponents.DotNetBar.ButtonX).Text != "Delete")))
										{
											// The filtered or unfiltered host pairing reload
											// follows bFilteredButton.
											if (bFilteredButton)
												btnHostAndGroupFiltered_Click(sender, null);
											else
												btnHostAndGroup_Click(sender, null);
										}
									}
									bNewRowAddCheck = false;

									#endregion

									break;

								#region "Save Wildcard Host"

								// Unlike the other wildcard views, the item type here is read from
								// each row rather than fixed.
								case "Wildcard Host":
									DbTransaction xTransWctHost = conn.BeginTransaction();
									try
									{
										foreach (Xceed.Grid.DataRow row in gridGroupAdmin.DataRows)
										{
											// Both the wildcard text and the item group must be
											// non-blank for a row to be sent.
											if ((row.Cells["Wildcard"].Value != null) && (row.Cells["Wildcard"].Value.ToString().Trim() != string.Empty) && (row.Cells["Item Group"].Value != null) && (row.Cells["Item Group"].Value.ToString().Trim() != string.Empty))
											{
												string strWildcardHidden = string.Empty;
												string strItemGroupHidden = string.Empty;
												string strItemType = string.Empty;
												string strItemTypeHidden = string.Empty;

												if (row.Cells["Wildcard Hidden"].Value != null)
													strWildcardHidden = row.Cells["Wildcard Hidden"].Value.ToString().Trim();

												if (row.Cells["Item Group Hidden"].Value != null)
													strItemGroupHidden = row.Cells["Item Group Hidden"].Value.ToString().Trim();

												// A null Item Type falls back to "Host". The cell
												// value is cast to string, so a non-string value
												// would throw and roll back the save.
												strItemType = (string)row.Cells["Item Type"].Value ?? "Host";
												// A null Item Type Hidden falls back to the current
												// type. Example: type "Host" with no hidden type
												// sends "Host" as both the new and the previous
												// type.
												strItemTypeHidden = (string)row.Cells["Item Type Hidden"].Value ?? strItemType;

												// The current type, wildcard and group go out with
												// their previous values. The hidden cells are not
												// refreshed here.
												objclsGroupAdminData.AddWildcardFeatureList(db, xTransWctHost, strItemType, row.Cells["Wildcard"].Value.ToString().Trim(), row.Cells["Item Group"].Value.ToString().Trim(), strItemGroupHidden, strWildcardHidden, strItemTypeHidden);

											}
										}
										// The rows commit together, or all roll back on the first
										// failure.
										xTransWctHost.Commit();
									}
									catch { xTransWctHost.Rollback(); throw; }
									if (sender.ToString() != "Read from Options File")
									{
										if ((sender.ToString() != "DevComponents.DotNetBar.ButtonX") || ((sender.ToString() == "DevComponents.DotNetBar.ButtonX") && ((sender as DevComponents.DotNetBar.ButtonX).Text != "Delete")))
										{
											// The wildcard host view reloads for every sender
											// except the options-file text and the Delete ButtonX.
											btnWildCardHost_Click(sender, null);
										}
									}
									bNewRowAddCheck = false;
									#endregion

									break;

								#region "Save Host and Group List"

								// This tab mirrors the user list tab: it always begins a
								// transaction, then takes the selection path, the grid path or
								// neither.
								case "tabHostAndGroupList":

									DbTransaction xTransHostListBox = conn.BeginTransaction();
									try
									{

										// Path one needs both host ribbon bars enabled and at
										// least one selection in each list. It sends every
										// host-and-group pair with an empty previous group.
										if (ribBarHostName.Enabled && lBoxHostName.SelectedItems.Count > 0 && ribBarHostGroup.Enabled && lBoxHostGroup.SelectedItems.Count > 0)
										{
											foreach (string strSelectedHostName in lBoxHostName.SelectedItems)
												foreach (string strSelectedHostGroup in lBoxHostGroup.SelectedItems)
													objclsGroupAdminData.AddUpdateUserNameHostGroupJunction(db, xTransHostListBox, strSelectedHostName, strSelectedHostGroup, string.Empty);

										}
										else if (!ribBarHostName.Enabled && !ribBarHostGroup.Enabled
											&& gridGroupAdmin.DataRows.Count > 0)
										{
											// Path two needs both ribbon bars disabled and at
											// least one grid row. Every row with a non-null Host
											// Name is sent with its group, or an empty string when
											// the group is null.
											string strSelectedHostGrp = string.Empty;
											foreach (Xceed.Grid.DataRow row in gridGroupAdmin.DataRows)
											{
												if (row.Cells["Host Name"].Value != null)
												{
													if (row.Cells["Host Group Name"].Value == null) strSelectedHostGrp = string.Empty;
													else strSelectedHostGrp = row.Cells["Host Group Name"].Value.ToString().Trim();

													// This path uses AddUpdateHostOptionFileData with
													// only the host and its group.
													objclsGroupAdminData.AddUpdateHostOptionFileData(db, xTransHostListBox, row.Cells["Host Name"].Value.ToString().Trim(), strSelectedHostGrp);
												}
											}
											// The Delete button is enabled and shown after the
											// grid rows are sent, ahead of the commit.
											btnDelete.Enabled = true;
											btnDelete.Visible = true;
										}

										// One commit covers whichever path ran; if neither ran,
										// the transaction is empty.
										xTransHostListBox.Commit();

									}
									catch
									{
										xTransHostListBox.Rollback();
										throw;
									}
									// The host list boxes are rebuilt after a commit whatever the
									// sender; a rollback skips this.
									HostListBox();
									bNewRowAddCheck = false;
									#endregion

									break;
							}
						}
						// The wait cursor is reset only on the normal path.
						Cursor.Current = Cursors.Default;
					}
					else
						DevComponents.DotNetBar.MessageBoxEx.Show(this, "There is no data for save.", "FENROTOR Group Admin", MessageBoxButtons.OK, MessageBoxIcon.Information);
				}
			}
			catch (Exception ex)
			{
				// Exceptions land here, such as configuration, connection or missing-column
				// errors and a failed, rolled-back save, and are shown as a plain message.
				foreach (KeyValuePair<Xceed.Grid.Cell, object> hidden in lstHiddenCells) hidden.Key.Value = hidden.Value;
				// The hidden cells are restored before the message is shown. Only the exception's
				// message text is shown, with an information icon, so the type of failure is not
				// shown.
				DevComponents.DotNetBar.MessageBoxEx.Show(this, ex.Message, "FENROTOR Group Admin", MessageBoxButtons.OK, MessageBoxIcon.Information);
			}
		}
	}
}
