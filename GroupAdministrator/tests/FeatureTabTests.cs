/*
 * Exercises the Feature tab's views of frmGroupAdmin end to end, as a user would. Each test seeds
 * tables through Exec, then inside OnForm opens a view with its ribbon button and edits the grid
 * or list boxes through the base class helpers. It then presses Save or Delete and compares both
 * the table rows and the grid rows against expected arrays. Rows and GridRows join each row's
 * fields with '|' and sort the results by ordinal order. Expected arrays therefore follow that
 * sort, not the order in which rows were inserted or shown.
 */
using System;
using System.Linq;
using System.Windows.Forms;
using DevComponents.DotNetBar;
using FlexReport.TestSupport;
using Xunit;

// DatabaseFactory reads the AppDomain's config file, which every test here rewrites: one test at a time.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace GroupAdministrator.Tests
{
    public sealed class StandInFixture : IDisposable
    {
        public readonly SqlStandIn Sql = SqlStandIn.Start();
        public void Dispose() { Sql.Dispose(); }
    }

    /// <summary>The Feature tab's jobs, each through the form's own handlers on a shown form, against a fresh
    /// database on the SQL Server stand-in.</summary>
    public class FeatureTabTests : GroupAdminFormTest
    {
        /// <summary>
        /// The base constructor saves the current config file and writes one pointing
        /// DatabaseFactory at a new database name; its Dispose restores or deletes that file after
        /// the test.
        /// </summary>
        public FeatureTabTests(StandInFixture fixture) : base(fixture) { }

        // ---- Feature ----

        [Fact]
        public void Feature_ListShowsTblAppName()
        {
            // MaxLic is set here but omitted in the next insert; the expected "ANSYS|solver|0"
            // shows that an omitted MaxLic reads as 0 in the grid.
            Exec("INSERT INTO tblAppName (AppName, Description, MaxLic) VALUES (@p0, @p1, @p2)", "CATIA", "3D design", 5);
            Exec("INSERT INTO tblAppName (AppName, Description) VALUES (@p0, @p1)", "ANSYS", "solver");
            OnForm(() =>
            {
                Click("btnFeature");
                // ANSYS comes first only because GridRows sorts ordinally, although it was
                // inserted second.
                Assert.Equal(new[] { "ANSYS|solver|0", "CATIA|3D design|5" },
                    GridRows("Feature Name", "Feature Description", "Override Available Licenses"));
            });
        }

        [Fact]
        public void Feature_RowTypedIntoInsertionRow_IsInsertedOnSave()
        {
            Exec("INSERT INTO tblAppName (AppName) VALUES (@p0)", "CATIA");
            OnForm(() =>
            {
                Click("btnFeature");
                // Type fills the insertion row cell by cell and commits it with EndEdit, so the
                // grid holds the new row before Save sends it.
                Type(("Feature Name", "NASTRAN"), ("Feature Description", "FEA solver"));
                Save();
                // CATIA was inserted without a Description, which reads back empty between the
                // bars, and without MaxLic, which reads back as 0.
                Assert.Equal(new[] { "CATIA||0", "NASTRAN|FEA solver|0" }, Rows("SELECT AppName, Description, MaxLic FROM tblAppName"));
                Assert.Equal(new[] { "CATIA", "NASTRAN" }, GridRows("Feature Name"));
            });
        }

        [Fact]
        public void Feature_EditedNameAndDescription_UpdateTheLoadedRow()
        {
            Exec("INSERT INTO tblAppName (AppName, Description, MaxLic) VALUES (@p0, @p1, @p2)", "CATIA", "old", 5);
            OnForm(() =>
            {
                Click("btnFeature");
                // Edit clears CurrentCell before moving to the target cell, so the second edit on
                // the same row starts from a left cell as a click elsewhere would.
                Edit(0, "Feature Name", "CATIA V5");
                Edit(0, "Feature Description", "3D design");
                Save();
                // MaxLic stays 5, so saving the two edited columns leaves the untouched column as
                // loaded.
                Assert.Equal(new[] { "CATIA V5|3D design|5" }, Rows("SELECT AppName, Description, MaxLic FROM tblAppName"));
            });
        }

        [Fact]
        public void Feature_TwoEqualNames_DuplicateRemovedAndNothingSaved()
        {
            Exec("INSERT INTO tblAppName (AppName) VALUES (@p0)", "CATIA");
            OnForm(() =>
            {
                Click("btnFeature");
                Type(("Feature Name", "ABAQUS"));
                // "catia" differs from the stored "CATIA" only in case and still counts as a
                // duplicate. The save then reports the removal and writes nothing, not even
                // ABAQUS. The grid keeps ABAQUS and the original CATIA row.
                Type(("Feature Name", "catia"));
                Save();
                Assert.Contains("Duplicate value(s) removed.", messages);
                Assert.Equal(new[] { "CATIA" }, Rows("SELECT AppName FROM tblAppName"));
                Assert.Equal(new[] { "ABAQUS", "CATIA" }, GridRows("Feature Name"));
            });
        }

        [Fact]
        public void Feature_Delete_AsksAndRemovesSelectedRowsWithTheirLinks()
        {
            foreach (string app in new[] { "ANSYS", "CATIA", "NASTRAN" }) Exec("INSERT INTO tblAppName (AppName) VALUES (@p0)", app);
            Exec("INSERT INTO tblAppGroups (AppGroupName) VALUES (@p0)", "CAD");
            Exec("INSERT INTO tblAppGroupsJunction (AppName, AppGroupName) VALUES (@p0, @p1)", "CATIA", "CAD");
            Exec("INSERT INTO tblAppGroupsJunction (AppName, AppGroupName) VALUES (@p0, @p1)", "NASTRAN", "CAD");
            OnForm(() =>
            {
                Click("btnFeature");
                // Rows 0 and 1 here are ANSYS and CATIA, as the later assertion that only NASTRAN
                // remains shows.
                Select(0, 1);
                // The delete button is clicked directly rather than through Press, so no DoEvents
                // runs. The confirmation is answered Yes by the default answer function.
                Field<ButtonX>("btnDelete").PerformClick();
                Assert.Contains("Do you want to delete selected record(s)?", messages);
                Assert.Equal(new[] { "NASTRAN" }, Rows("SELECT AppName FROM tblAppName"));
                // CATIA's link to CAD goes with the feature, while NASTRAN's link is left
                // untouched.
                Assert.Equal(new[] { "NASTRAN|CAD" }, Rows("SELECT AppName, AppGroupName FROM tblAppGroupsJunction"));
                Assert.Equal(new[] { "NASTRAN" }, GridRows("Feature Name"));
            });
        }

        // ---- Feature Group ----

        [Fact]
        public void FeatureGroup_Rename_FollowsIntoLinksAndWildcardRules()
        {
            Exec("INSERT INTO tblAppGroups (AppGroupName, Description) VALUES (@p0, @p1)", "CAD", "design tools");
            Exec("INSERT INTO tblAppGroupsJunction (AppName, AppGroupName) VALUES (@p0, @p1)", "CATIA", "CAD");
            // The wildcard rule names CAD in ItemGroup, so the rename below must reach it as well
            // as the junction row.
            Exec("INSERT INTO tblWildcard (ItemType, Wildcard, ItemGroup) VALUES (@p0, @p1, @p2)", "Feature", "CAT*", "CAD");
            OnForm(() =>
            {
                Click("btnFeatureGroup");
                Assert.Equal(new[] { "CAD|design tools" }, GridRows("Feature Group Name", "Feature Group Description"));
                Edit(0, "Feature Group Name", "Design");
                Save();
                Assert.Equal(new[] { "Design|design tools" }, Rows("SELECT AppGroupName, Description FROM tblAppGroups"));
                // Renaming CAD to Design rewrites the group name in the junction table and in
                // tblWildcard.ItemGroup, keeping both links pointing at the renamed group.
                Assert.Equal(new[] { "CATIA|Design" }, Rows("SELECT AppName, AppGroupName FROM tblAppGroupsJunction"));
                Assert.Equal(new[] { "Feature|CAT*|Design" }, Rows("SELECT ItemType, Wildcard, ItemGroup FROM tblWildcard"));
            });
        }

        [Fact]
        public void FeatureGroup_InsertThenDelete_RemovesTheGroupWithItsLinks()
        {
            Exec("INSERT INTO tblAppGroups (AppGroupName) VALUES (@p0)", "CAD");
            Exec("INSERT INTO tblAppGroupsJunction (AppName, AppGroupName) VALUES (@p0, @p1)", "CATIA", "CAD");
            OnForm(() =>
            {
                Click("btnFeatureGroup");
                Type(("Feature Group Name", "Solvers"));
                Save();
                Assert.Equal(new[] { "CAD", "Solvers" }, Rows("SELECT AppGroupName FROM tblAppGroups"));
                // Row 0 is CAD, since only CAD is gone afterwards; deleting it also clears CATIA's
                // junction row.
                Select(0);
                Field<ButtonX>("btnDelete").PerformClick();
                Assert.Equal(new[] { "Solvers" }, Rows("SELECT AppGroupName FROM tblAppGroups"));
                Assert.Empty(Rows("SELECT AppName FROM tblAppGroupsJunction"));
            });
        }

        // ---- Feature and Group / Not in Group ----

        [Fact]
        public void FeatureAndGroup_GroupFromTheComboIsLinked_NoneRemovesTheLink()
        {
            foreach (string app in new[] { "ANSYS", "CATIA" }) Exec("INSERT INTO tblAppName (AppName) VALUES (@p0)", app);
            foreach (string group in new[] { "CAD", "Solvers" }) Exec("INSERT INTO tblAppGroups (AppGroupName) VALUES (@p0)", group);
            Exec("INSERT INTO tblAppGroupsJunction (AppName, AppGroupName) VALUES (@p0, @p1)", "CATIA", "CAD");
            OnForm(() =>
            {
                Click("btnFeatureAndGroup");
                // ANSYS has no junction row and shows an empty group cell.
                Assert.Equal(new[] { "ANSYS|", "CATIA|CAD" }, GridRows("Feature Name", "Feature Group Name"));
                // Row 0 (ANSYS) gets Solvers and row 1 (CATIA) gets "None". After saving, only the
                // ANSYS link exists, so choosing None deletes a feature's link.
                Edit(0, "Feature Group Name", "Solvers");
                Edit(1, "Feature Group Name", "None");
                Save();
                Assert.Equal(new[] { "ANSYS|Solvers" }, Rows("SELECT AppName, AppGroupName FROM tblAppGroupsJunction"));
            });
        }

        [Fact]
        public void NotInGroup_ListsOnlyFeaturesWithoutAGroup()
        {
            foreach (string app in new[] { "ANSYS", "CATIA", "NASTRAN" }) Exec("INSERT INTO tblAppName (AppName) VALUES (@p0)", app);
            // CATIA is linked to CAD although CAD is not in tblAppGroups; the filtered view still
            // hides it, so only the junction row decides membership.
            Exec("INSERT INTO tblAppGroupsJunction (AppName, AppGroupName) VALUES (@p0, @p1)", "CATIA", "CAD");
            OnForm(() =>
            {
                Click("btnFeatureAndGroupFiltered");
                Assert.Equal(new[] { "ANSYS", "NASTRAN" }, GridRows("Feature Name"));
            });
        }

        [Fact]
        public void Feature_SaveThatFails_ShowsTheError_AndKeepsTheEdits()
        {
            foreach (string app in new[] { "A", "B", "C" }) Exec("INSERT INTO tblAppName (AppName) VALUES (@p0)", app);
            OnForm(() =>
            {
                Click("btnFeature");
                // RowOf finds each row by its shown name, so the edits do not depend on the grid's
                // row order.
                int a = RowOf("A", "Feature Name"), b = RowOf("B", "Feature Name"), c = RowOf("C", "Feature Name");
                Edit(a, "Feature Name", "X");
                // B becomes C while C still exists, so that row fails; C is then renamed to D.
                Edit(b, "Feature Name", "C");   // C is still taken when this row is sent
                Edit(c, "Feature Name", "D");
                Save();
                // One failure shows one message box. The table still holds A, B and C, so none of
                // the three renames was kept, not even A to X. The grid keeps all three edits,
                // sorted as C, D, X.
                Assert.Single(messages);
                Assert.Equal(new[] { "A", "B", "C" }, Rows("SELECT AppName FROM tblAppName"));
                Assert.Equal(new[] { "C", "D", "X" }, GridRows("Feature Name"));
            });
        }

        // ---- Wildcard Feature ----

        [Fact]
        public void WildcardFeature_RuleTypedIntoInsertionRow_IsAdded()
        {
            Exec("INSERT INTO tblAppGroups (AppGroupName) VALUES (@p0)", "CAD");
            OnForm(() =>
            {
                Click("btnWildCardFeature");
                // Only Wildcard and Item Group are typed; the expected rows show Item Type filled
                // with "Feature" both in the table and in the grid.
                Type(("Wildcard", "CAT*"), ("Item Group", "CAD"));
                Save();
                Assert.Equal(new[] { "Feature|CAT*|CAD" }, Rows("SELECT ItemType, Wildcard, ItemGroup FROM tblWildcard"));
                Assert.Equal(new[] { "Feature|CAT*|CAD" }, GridRows("Item Type", "Wildcard", "Item Group"));
            });
        }

        [Fact]
        public void WildcardFeature_ValueWithoutStarOrQuestionMark_IsRejectedAndCleared()
        {
            Exec("INSERT INTO tblWildcard (ItemType, Wildcard, ItemGroup) VALUES (@p0, @p1, @p2)", "Feature", "CAT*", "CAD");
            OnForm(() =>
            {
                Click("btnWildCardFeature");
                // The edit is checked as soon as the cell changes, with no Save: "CATIA" has
                // neither '*' nor '?', so a message is shown and the cell is reset to an empty
                // string.
                Edit(0, "Wildcard", "CATIA");
                Assert.Equal(new[] { "Please enter valid wildcard value." }, messages);
                Assert.Equal("", Grid.DataRows[0].Cells["Wildcard"].Value);
                // "CATI?" passes because it holds a '?', and the message count stays at one.
                Edit(0, "Wildcard", "CATI?");
                Assert.Single(messages);
                Assert.Equal("CATI?", Grid.DataRows[0].Cells["Wildcard"].Value);
            });
        }

        [Fact]
        public void WildcardFeature_SamePatternAndGroupTwice_DuplicateRemoved_OtherGroupKept()
        {
            OnForm(() =>
            {
                Click("btnWildCardFeature");
                Type(("Wildcard", "CAT*"), ("Item Group", "CAD"));
                Type(("Wildcard", "CAT*"), ("Item Group", "CAD"));
                // Two rows with equal pattern and group make the save report the duplicate and
                // write nothing, as with feature names.
                Save();
                Assert.Contains("Duplicate value(s) removed.", messages);
                Assert.Empty(Rows("SELECT Wildcard FROM tblWildcard"));
                // The same pattern with another group is not a duplicate. This save writes the
                // kept CAD row and the Design row, for two rows in all.
                Type(("Wildcard", "CAT*"), ("Item Group", "Design"));
                Save();
                Assert.Equal(new[] { "Feature|CAT*|CAD", "Feature|CAT*|Design" }, Rows("SELECT ItemType, Wildcard, ItemGroup FROM tblWildcard"));
            });
        }

        [Fact]
        public void WildcardFeature_EarlierRowWithAnEmptyKeyCell_IsSkipped_TheOthersAreSaved()
        {
            foreach (string group in new[] { "CAD", "Solvers" }) Exec("INSERT INTO tblAppGroups (AppGroupName) VALUES (@p0)", group);
            OnForm(() =>
            {
                Click("btnWildCardFeature");
                // The first row lacks a Wildcard and the third lacks an Item Group. Both are
                // skipped without any message box, while the two complete rows are saved.
                Type(("Item Group", "CAD"));
                Type(("Wildcard", "CAT*"), ("Item Group", "CAD"));
                Type(("Wildcard", "NAS*"));
                Type(("Wildcard", "NAS*"), ("Item Group", "Solvers"));
                Save();
                Assert.Empty(messages);
                Assert.Equal(new[] { "Feature|CAT*|CAD", "Feature|NAS*|Solvers" }, Rows("SELECT ItemType, Wildcard, ItemGroup FROM tblWildcard"));
            });
        }

        // ---- Lists tab ----

        [Fact]
        public void ListsTab_Save_LinksEverySelectedFeatureToEverySelectedGroup()
        {
            foreach (string app in new[] { "ANSYS", "CATIA", "NASTRAN" }) Exec("INSERT INTO tblAppName (AppName) VALUES (@p0)", app);
            foreach (string group in new[] { "CAD", "Solvers" }) Exec("INSERT INTO tblAppGroups (AppGroupName) VALUES (@p0)", group);
            OnForm(() =>
            {
                // The tab is switched by setting Checked directly, without the Tab helper's
                // DoEvents.
                Field<RibbonTabItem>("tabFeatureAndGroup").Checked = true;
                ListBox features = Field<ListBox>("lBoxFeatureName"), groups = Field<ListBox>("lBoxFeatureGroup");
                Assert.Equal(new[] { "ANSYS", "CATIA", "NASTRAN" }, features.Items.Cast<object>().Select(o => o.ToString()));
                // Items 0 and 2 are ANSYS and NASTRAN, picked with both groups. Save links every
                // picked feature to every picked group, making 2 × 2 = 4 junction rows. CATIA, not
                // picked, stays without a link.
                features.SetSelected(0, true);
                features.SetSelected(2, true);
                groups.SetSelected(0, true);
                groups.SetSelected(1, true);
                Save();
                Assert.Equal(new[] { "ANSYS|CAD", "ANSYS|Solvers", "NASTRAN|CAD", "NASTRAN|Solvers" },
                    Rows("SELECT AppName, AppGroupName FROM tblAppGroupsJunction"));
                // After saving, the grid shows the feature-and-group view, with one row per link
                // plus CATIA with an empty group.
                Assert.Equal(new[] { "ANSYS|CAD", "ANSYS|Solvers", "CATIA|", "NASTRAN|CAD", "NASTRAN|Solvers" },
                    GridRows("Feature Name", "Feature Group Name"));
            });
        }

        // ---- Leaving a view ----

        [Fact]
        public void LeavingAViewWithUnsavedChanges_AsksToSave_AndYesSaves()
        {
            Exec("INSERT INTO tblAppName (AppName, Description) VALUES (@p0, @p1)", "CATIA", "old");
            OnForm(() =>
            {
                Click("btnFeature");
                // Switching views without edits shows no message box.
                Click("btnFeatureGroup");
                Assert.Empty(messages);
                Click("btnFeature");
                Edit(0, "Feature Description", "new");
                // After an edit, leaving the view asks to save. The default answer is Yes, so the
                // new description is written before the other view opens.
                Click("btnFeatureGroup");
                Assert.Equal(new[] { "Do you want to save the changes?" }, messages);
                Assert.Equal(new[] { "CATIA|new" }, Rows("SELECT AppName, Description FROM tblAppName"));
            });
        }
    }
}
