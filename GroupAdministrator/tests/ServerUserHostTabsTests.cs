/*
 * Drives the group administration form through its own button, tab, grid and list-box handlers,
 * and checks each change both in the database tables and in the grid the form shows. Each test
 * seeds rows with Exec, then inside OnForm opens a view, types into the insertion row or edits
 * cells, saves, and reads back. Rows reads the database and GridRows reads the grid, and both are
 * compared in order as pipe-joined column values. Prompts the form raises are collected in
 * messages, and answer sets the reply to them. The Server, User and Host tabs, the wildcard
 * update, exit and the width spinners each have their own group of tests.
 */
using System.Linq;
using System.Windows.Forms;
using DevComponents.DotNetBar;
using DevComponents.Editors;
using Xunit;

namespace GroupAdministrator.Tests
{
    /// <summary>The Server, User and Host tabs' jobs, Update from Wildcards, Exit/close and the width spinners,
    /// each through the form's own handlers against the SQL Server stand-in.</summary>
    public class ServerUserHostTabsTests : GroupAdminFormTest
    {
        public ServerUserHostTabsTests(StandInFixture fixture) : base(fixture) { }

        // ---- Server tab ----

        [Fact]
        public void Server_RowsTypedEditedAndDeleted_ReachTblServerNames()
        {
            // Only the first server gets a description and MaxLic. The second has neither, and
            // both readbacks below expect an empty description and 0 for it.
            Exec("INSERT INTO tblServerNames (ServerName, Description, MaxLic) VALUES (@p0, @p1, @p2)", "lic01", "main", 10);
            Exec("INSERT INTO tblServerNames (ServerName) VALUES (@p0)", "lic02");
            // A group link for the first server, so that deleting that server can be shown to
            // remove its junction row as well.
            Exec("INSERT INTO tblServerGroupsJunction (ServerGroupName, ServerName) VALUES (@p0, @p1)", "EU", "lic01");
            OnForm(() =>
            {
                Click("btnServer");
                // The grid columns map in order onto ServerName, Description and MaxLic. A missing
                // MaxLic shows as 0, not empty.
                Assert.Equal(new[] { "lic01|main|10", "lic02||0" }, GridRows("Server Name", "Server Description", "Override Available Licenses"));
                // Type fills the grid's insertion row with the named cells only. The licence
                // column is left untouched, and the table expects 0 for it after the save.
                Type(("Server Name", "lic03"), ("Server Description", "backup"));
                // Row 1 is the second seeded server. Changing its key column must rename that row,
                // not add one, so after the save the table still holds three rows.
                Edit(1, "Server Name", "lic02b");
                Save();
                Assert.Equal(new[] { "lic01|main|10", "lic02b||0", "lic03|backup|0" }, Rows("SELECT ServerName, Description, MaxLic FROM tblServerNames"));
                // Deleting row 0 removes the first server. The assertions that follow expect its
                // link in tblServerGroupsJunction to be gone too.
                Select(0);
                Press("btnDelete");
                Assert.Equal(new[] { "lic02b", "lic03" }, Rows("SELECT ServerName FROM tblServerNames"));
                Assert.Empty(Rows("SELECT ServerName FROM tblServerGroupsJunction"));
            });
        }

        /// <summary>
        /// Renaming a server group must carry the new name into its junction rows and into
        /// Server-type wildcard rules. The User-type rule with the same group name must keep the
        /// old name, as the last assertion shows.
        /// </summary>
        [Fact]
        public void ServerGroup_Rename_FollowsIntoLinksAndServerWildcardRules()
        {
            Exec("INSERT INTO tblServerGroups (ServerGroupName, Description) VALUES (@p0, @p1)", "EU", "europe");
            Exec("INSERT INTO tblServerGroupsJunction (ServerGroupName, ServerName) VALUES (@p0, @p1)", "EU", "lic01");
            Exec("INSERT INTO tblWildcard (ItemType, Wildcard, ItemGroup) VALUES (@p0, @p1, @p2)", "Server", "lic*", "EU");
            Exec("INSERT INTO tblWildcard (ItemType, Wildcard, ItemGroup) VALUES (@p0, @p1, @p2)", "User", "eu*", "EU");
            OnForm(() =>
            {
                Click("btnServerGroup");
                Edit(0, "Server Group Name", "Europe");
                Save();
                Assert.Equal(new[] { "Europe|europe" }, Rows("SELECT ServerGroupName, Description FROM tblServerGroups"));
                Assert.Equal(new[] { "lic01|Europe" }, Rows("SELECT ServerName, ServerGroupName FROM tblServerGroupsJunction"));
                Assert.Equal(new[] { "Server|lic*|Europe", "User|eu*|EU" }, Rows("SELECT ItemType, Wildcard, ItemGroup FROM tblWildcard"));
            });
        }

        /// <summary>
        /// In the server-to-group view, a group cell holding None removes the server's link and a
        /// group name adds one. The filtered view lists only servers with no link.
        /// </summary>
        [Fact]
        public void ServerAndGroup_ComboLinksAndNoneUnlinks_NotInGroupListsTheRest()
        {
            foreach (string server in new[] { "lic01", "lic02", "lic03" }) Exec("INSERT INTO tblServerNames (ServerName) VALUES (@p0)", server);
            foreach (string group in new[] { "EU", "US" }) Exec("INSERT INTO tblServerGroups (ServerGroupName) VALUES (@p0)", group);
            Exec("INSERT INTO tblServerGroupsJunction (ServerGroupName, ServerName) VALUES (@p0, @p1)", "EU", "lic01");
            OnForm(() =>
            {
                Click("btnServerAndGroup");
                // Servers with no junction row show an empty group cell.
                Assert.Equal(new[] { "lic01|EU", "lic02|", "lic03|" }, GridRows("Server Name", "Server Group Name"));
                Edit(0, "Server Group Name", "None");
                Edit(1, "Server Group Name", "US");
                Save();
                // After the save, only the second server's new link remains. The first server's
                // link was cleared by None and the third server was never linked.
                Assert.Equal(new[] { "lic02|US" }, Rows("SELECT ServerName, ServerGroupName FROM tblServerGroupsJunction"));
                Click("btnServerAndGroupFiltered");
                Assert.Equal(new[] { "lic01", "lic03" }, GridRows("Server Name"));
            });
        }

        /// <summary>
        /// Item Type is not typed here, but the table and grid both expect Server, the type this
        /// view stores.
        /// </summary>
        [Fact]
        public void WildcardServer_RuleTypedIntoInsertionRow_IsAdded_AndDeleted()
        {
            Exec("INSERT INTO tblServerGroups (ServerGroupName) VALUES (@p0)", "US");
            OnForm(() =>
            {
                Click("btnWildCardServer");
                Type(("Wildcard", "srv?"), ("Item Group", "US"));
                Save();
                Assert.Equal(new[] { "Server|srv?|US" }, Rows("SELECT ItemType, Wildcard, ItemGroup FROM tblWildcard"));
                Assert.Equal(new[] { "Server|srv?|US" }, GridRows("Item Type", "Wildcard", "Item Group"));
                Select(0);
                Press("btnDelete");
                Assert.Empty(Rows("SELECT Wildcard FROM tblWildcard"));
            });
        }

        /// <summary>
        /// Each picked server is linked to each picked group, so one server and two groups give 1 ×
        /// 2 = 2 junction rows.
        /// </summary>
        [Fact]
        public void ServerLists_Save_LinksSelectedServersToSelectedGroups_DeleteRemovesAnAssociation()
        {
            foreach (string server in new[] { "lic01", "lic02" }) Exec("INSERT INTO tblServerNames (ServerName) VALUES (@p0)", server);
            foreach (string group in new[] { "EU", "US" }) Exec("INSERT INTO tblServerGroups (ServerGroupName) VALUES (@p0)", group);
            OnForm(() =>
            {
                Tab("tabServerAndGroupList");
                Pick("lBoxServerName", "lic01");
                Pick("lBoxServerGroup", "EU", "US");
                Save();
                Assert.Equal(new[] { "lic01|EU", "lic01|US" }, Rows("SELECT ServerName, ServerGroupName FROM tblServerGroupsJunction"));
                // After the save the grid lists every server, so the unpicked second server shows
                // with an empty group.
                Assert.Equal(new[] { "lic01|EU", "lic01|US", "lic02|" }, GridRows("Server Name", "Server Group Name"));
                // RowOf finds the grid row holding the given values, so the delete targets the
                // second link whatever the row order.
                Select(RowOf("lic01|US", "Server Name", "Server Group Name"));
                Press("btnDelete");
                // The only prompt is the delete confirmation. The reply it gets lets the delete go
                // ahead, since the next assertion shows one link gone.
                Assert.Equal(new[] { "Do you want to delete selected association(s)?" }, messages);
                Assert.Equal(new[] { "lic01|EU" }, Rows("SELECT ServerName, ServerGroupName FROM tblServerGroupsJunction"));
            });
        }

        // ---- User tab ----

        [Fact]
        public void User_ThreeDescriptions_AreInsertedAndUpdated_DeleteRemovesTheLinks()
        {
            Exec("INSERT INTO tblUserDetails (UserName, UserDescription1, UserDescription2, UserDescription3) VALUES (@p0, @p1, @p2, @p3)", "alice", "Dev", "Bldg 4", "ext 12");
            // A link to GroupId 1, so deleting the user can be shown to clear tblUserNameGroup as
            // well.
            Exec("INSERT INTO tblUserNameGroup (UserName, GroupId) VALUES (@p0, @p1)", "alice", 1);
            OnForm(() =>
            {
                Click("btnUser");
                Type(("User Name", "bob"), ("User Description1", "QA"), ("User Description2", "Bldg 5"), ("User Description3", "ext 7"));
                // Row 0 is the seeded user. Only its third description changes, and the same save
                // must both insert the typed row and update this one.
                Edit(0, "User Description3", "ext 13");
                Save();
                Assert.Equal(new[] { "alice|Dev|Bldg 4|ext 13", "bob|QA|Bldg 5|ext 7" },
                    Rows("SELECT UserName, UserDescription1, UserDescription2, UserDescription3 FROM tblUserDetails"));
                Assert.Equal(new[] { "alice|Dev|Bldg 4|ext 13", "bob|QA|Bldg 5|ext 7" },
                    GridRows("User Name", "User Description1", "User Description2", "User Description3"));
                Select(0);
                Press("btnDelete");
                Assert.Equal(new[] { "bob" }, Rows("SELECT UserName FROM tblUserDetails"));
                Assert.Empty(Rows("SELECT UserName FROM tblUserNameGroup"));
            });
        }

        /// <summary>
        /// Group ids come from the database in insertion order, so the first typed group gets 1 and
        /// the second gets 2. MaxLic ends up as 0 when not typed.
        /// </summary>
        [Fact]
        public void UserGroup_IdsComeFromTheDatabase_RenameKeepsTheId_DeleteRemovesTheLinks()
        {
            // Two rules point at the same group name with different item types. After the rename
            // only the User rule follows.
            Exec("INSERT INTO tblWildcard (ItemType, Wildcard, ItemGroup) VALUES (@p0, @p1, @p2)", "User", "al*", "dev");
            Exec("INSERT INTO tblWildcard (ItemType, Wildcard, ItemGroup) VALUES (@p0, @p1, @p2)", "Server", "lic*", "dev");
            OnForm(() =>
            {
                Click("btnUserGroup");
                Type(("User Group Name", "dev"), ("User Group Description", "developers"));
                Type(("User Group Name", "qa"));
                Save();
                Assert.Equal(new[] { "1|dev|developers|0", "2|qa||0" }, Rows("SELECT GroupId, GroupName, GroupDescription, MaxLic FROM tblGroups"));
                // A link inserted straight into the database, keyed by the second group's id 2.
                // Deleting that group below must clear it.
                Exec("INSERT INTO tblUserNameGroup (UserName, GroupId) VALUES (@p0, @p1)", "bob", 2);
                // The rename must keep GroupId 1, as the next read of tblGroups shows.
                Edit(0, "User Group Name", "developers");
                Save();
                Assert.Equal(new[] { "1|developers", "2|qa" }, Rows("SELECT GroupId, GroupName FROM tblGroups"));
                Assert.Equal(new[] { "Server|lic*|dev", "User|al*|developers" }, Rows("SELECT ItemType, Wildcard, ItemGroup FROM tblWildcard"));
                Select(RowOf("qa", "User Group Name"));
                Press("btnDelete");
                Assert.Equal(new[] { "developers" }, Rows("SELECT GroupName FROM tblGroups"));
                Assert.Empty(Rows("SELECT UserName FROM tblUserNameGroup"));
            });
        }

        /// <summary>
        /// The grid shows group names, but tblUserNameGroup stores GroupId. The combo choice is
        /// translated to an id on save.
        /// </summary>
        [Fact]
        public void UserAndGroup_ComboLinksByGroupId_NoneUnlinks_NotInGroupListsTheRest()
        {
            foreach (string user in new[] { "alice", "bob", "carol" }) Exec("INSERT INTO tblUserDetails (UserName) VALUES (@p0)", user);
            foreach (string group in new[] { "dev", "qa" }) Exec("INSERT INTO tblGroups (GroupName) VALUES (@p0)", group);
            Exec("INSERT INTO tblUserNameGroup (UserName, GroupId) VALUES (@p0, @p1)", "alice", 1);
            OnForm(() =>
            {
                Click("btnUserAndGroup");
                Assert.Equal(new[] { "alice|dev", "bob|", "carol|" }, GridRows("User Name", "User Group Name"));
                Edit(0, "User Group Name", "qa");
                Edit(1, "User Group Name", "dev");
                Save();
                // Row 0 chose qa, the second group inserted, so it is stored as 2. Row 1 chose
                // dev, so it is stored as 1. The existing link of row 0 is updated rather than
                // duplicated.
                Assert.Equal(new[] { "alice|2", "bob|1" }, Rows("SELECT UserName, GroupId FROM tblUserNameGroup"));
                // None on row 0 deletes its link and leaves the other user's link alone.
                Edit(0, "User Group Name", "None");
                Save();
                Assert.Equal(new[] { "bob|1" }, Rows("SELECT UserName, GroupId FROM tblUserNameGroup"));
                Click("btnUserAndGroupFiltered");
                // Only users with no link remain in the filtered view: row 0 just lost its link,
                // and the third user never had one.
                Assert.Equal(new[] { "alice", "carol" }, GridRows("User Name"));
            });
        }

        /// <summary>
        /// Changing the group of an existing rule must update it in place, so the table still holds
        /// one row after the second save.
        /// </summary>
        [Fact]
        public void WildcardUser_RuleIsAdded_AndItsGroupChangedInPlace()
        {
            foreach (string group in new[] { "dev", "qa" }) Exec("INSERT INTO tblGroups (GroupName) VALUES (@p0)", group);
            OnForm(() =>
            {
                Click("btnWildCardUser");
                Type(("Wildcard", "al*"), ("Item Group", "dev"));
                Save();
                Assert.Equal(new[] { "User|al*|dev" }, Rows("SELECT ItemType, Wildcard, ItemGroup FROM tblWildcard"));
                Edit(0, "Item Group", "qa");
                Save();
                Assert.Equal(new[] { "User|al*|qa" }, Rows("SELECT ItemType, Wildcard, ItemGroup FROM tblWildcard"));
            });
        }

        /// <summary>
        /// Two picked users times one picked group give two links. Both carry GroupId 2 because qa
        /// was inserted second.
        /// </summary>
        [Fact]
        public void UserLists_Save_LinksSelectedUsersToSelectedGroups()
        {
            foreach (string user in new[] { "alice", "bob", "carol" }) Exec("INSERT INTO tblUserDetails (UserName) VALUES (@p0)", user);
            foreach (string group in new[] { "dev", "qa" }) Exec("INSERT INTO tblGroups (GroupName) VALUES (@p0)", group);
            OnForm(() =>
            {
                Tab("tabUserAndGroupList");
                Pick("lBoxUserName", "alice", "carol");
                Pick("lBoxUserGroup", "qa");
                Save();
                Assert.Equal(new[] { "alice|2", "carol|2" }, Rows("SELECT UserName, GroupId FROM tblUserNameGroup"));
                // The grid after the save lists all users, so the unpicked one shows an empty
                // group.
                Assert.Equal(new[] { "alice|qa", "bob|", "carol|qa" }, GridRows("User Name", "User Group Name"));
            });
        }

        // ---- Host tab ----

        [Fact]
        public void Host_DescriptionsAndAddresses_AreInsertedAndUpdated()
        {
            Exec("INSERT INTO tblHostDetails (HostName, HostDescription1, HostDescription2, HostIPv4, HostIPv6) VALUES (@p0, @p1, @p2, @p3, @p4)",
                "pc1", "lab", "rack 2", "10.0.0.1", "fe80::1");
            OnForm(() =>
            {
                Click("btnHost");
                // All five host columns are filled on the insertion row.
                Type(("Host Name", "pc2"), ("Host Description1", "office"), ("Host Description2", "desk 9"), ("Host IPv4", "10.0.0.2"), ("Host IPv6", "fe80::2"));
                // Two cells of the same existing row are edited before a single save, and both
                // must reach the table.
                Edit(0, "Host IPv4", "10.0.0.11");
                Edit(0, "Host IPv6", "fe80::11");
                Save();
                Assert.Equal(new[] { "pc1|lab|rack 2|10.0.0.11|fe80::11", "pc2|office|desk 9|10.0.0.2|fe80::2" },
                    Rows("SELECT HostName, HostDescription1, HostDescription2, HostIPv4, HostIPv6 FROM tblHostDetails"));
            });
        }

        /// <summary>
        /// Renaming a host group must follow into the Host, HostIPv4 and HostIPv6 wildcard rules
        /// but not into the User rule. The link in tblUserNameHostGroup is keyed by HostGroupId 1,
        /// so it stays valid unchanged.
        /// </summary>
        [Fact]
        public void HostGroup_Rename_FollowsIntoTheThreeHostWildcardTypes()
        {
            Exec("INSERT INTO tblHostGroups (HostGroupName, HostGroupDescription, MaxLic) VALUES (@p0, @p1, @p2)", "labs", "test labs", 4);
            // The link refers to the group by id 1, the id the single seeded group receives.
            Exec("INSERT INTO tblUserNameHostGroup (HostName, HostGroupId) VALUES (@p0, @p1)", "pc1", 1);
            foreach (string type in new[] { "Host", "HostIPv4", "HostIPv6", "User" })
                Exec("INSERT INTO tblWildcard (ItemType, Wildcard, ItemGroup) VALUES (@p0, @p1, @p2)", type, "x*", "labs");
            OnForm(() =>
            {
                Click("btnHostGroup");
                Assert.Equal(new[] { "labs|test labs|4" }, GridRows("Host Group Name", "Host Group Description", "Override Available Licenses"));
                Edit(0, "Host Group Name", "Labs");
                Save();
                Assert.Equal(new[] { "1|Labs|test labs|4" }, Rows("SELECT HostGroupId, HostGroupName, HostGroupDescription, MaxLic FROM tblHostGroups"));
                Assert.Equal(new[] { "HostIPv4|Labs", "HostIPv6|Labs", "Host|Labs", "User|labs" }, Rows("SELECT ItemType, ItemGroup FROM tblWildcard"));
                Assert.Equal(new[] { "pc1|1" }, Rows("SELECT HostName, HostGroupId FROM tblUserNameHostGroup"));
            });
        }

        /// <summary>
        /// A link in tblUserNameHostGroup may name a host by its name, its IPv4 value or its IPv6
        /// value. The grid shows each under the matching host.
        /// </summary>
        [Fact]
        public void HostAndGroup_LinkByNameIPv4OrIPv6_ShowsUnderTheHost_ComboRelinks_NotInGroupListsTheRest()
        {
            // Host i gets IPv4 and IPv6 values ending in i, so the address-keyed links below map
            // back to hosts 2 and 3.
            for (int i = 1; i <= 4; i++)
                Exec("INSERT INTO tblHostDetails (HostName, HostIPv4, HostIPv6) VALUES (@p0, @p1, @p2)", "pc" + i, "10.0.0." + i, "fe80::" + i);
            foreach (string group in new[] { "labs", "office" }) Exec("INSERT INTO tblHostGroups (HostGroupName) VALUES (@p0)", group);
            Exec("INSERT INTO tblUserNameHostGroup (HostName, HostGroupId) VALUES (@p0, @p1)", "pc1", 1);
            Exec("INSERT INTO tblUserNameHostGroup (HostName, HostGroupId) VALUES (@p0, @p1)", "10.0.0.2", 2);
            Exec("INSERT INTO tblUserNameHostGroup (HostName, HostGroupId) VALUES (@p0, @p1)", "fe80::3", 1);
            OnForm(() =>
            {
                Click("btnHostAndGroup");
                // The second host shows office (id 2) through its IPv4 link, and the third shows
                // labs (id 1) through its IPv6 link. The fourth has no link.
                Assert.Equal(new[] { "pc1|labs", "pc2|office", "pc3|labs", "pc4|" }, GridRows("Host Name", "Host Group Name"));
                Edit(0, "Host Group Name", "None");
                Edit(3, "Host Group Name", "office");
                Save();
                // None on row 0 removes only the first host's name-keyed link. Choosing office on
                // row 3 adds a name-keyed link with id 2. The address-keyed links stay as they
                // were.
                Assert.Equal(new[] { "10.0.0.2|2", "fe80::3|1", "pc4|2" }, Rows("SELECT HostName, HostGroupId FROM tblUserNameHostGroup"));
                Click("btnHostAndGroupFiltered");
                // Only the first host is left with no link of any kind.
                Assert.Equal(new[] { "pc1" }, GridRows("Host Name"));
            });
        }

        /// <summary>
        /// The Item Type chosen in the combo is stored as given. A rule typed without one is stored
        /// as Host.
        /// </summary>
        [Fact]
        public void WildcardHost_ItemTypeFromTheCombo_IsStored_EmptyTypeIsHost()
        {
            Exec("INSERT INTO tblHostGroups (HostGroupName) VALUES (@p0)", "labs");
            OnForm(() =>
            {
                Click("btnWildCardHost");
                Type(("Item Type", "HostIPv6"), ("Wildcard", "fe80*"), ("Item Group", "labs"));
                Type(("Wildcard", "pc*"), ("Item Group", "labs"));
                Save();
                // The typed order is kept: the HostIPv6 rule comes first and the untyped rule
                // second.
                Assert.Equal(new[] { "HostIPv6|fe80*|labs", "Host|pc*|labs" }, Rows("SELECT ItemType, Wildcard, ItemGroup FROM tblWildcard"));
                Assert.Equal(new[] { "HostIPv6|fe80*|labs", "Host|pc*|labs" }, GridRows("Item Type", "Wildcard", "Item Group"));
                // The row is found by its type, so the delete hits the HostIPv6 rule.
                Select(RowOf("HostIPv6", "Item Type"));
                Press("btnDelete");
                Assert.Equal(new[] { "Host|pc*|labs" }, Rows("SELECT ItemType, Wildcard, ItemGroup FROM tblWildcard"));
            });
        }

        [Fact]
        public void WildcardHost_RuleTypedWithoutType_SavedByDelete_IsDeleted()
        {
            Exec("INSERT INTO tblHostGroups (HostGroupName) VALUES (@p0)", "labs");
            OnForm(() =>
            {
                Click("btnWildCardHost");
                // The rule is typed without an Item Type, so it is saved as Host by the delete
                // below.
                Type(("Wildcard", "pc*"), ("Item Group", "labs"));
                Select(0);
                Press("btnDelete");   // saves the pending rule first, without reloading the view
                Assert.Empty(Rows("SELECT ItemType, Wildcard, ItemGroup FROM tblWildcard"));
                // The grid is empty as well, so the deleted row was also taken out of the
                // unreloaded view.
                Assert.Empty(Grid.DataRows);
            });
        }

        [Fact]
        public void HostLists_Save_LinksSelectedHostsToSelectedGroups()
        {
            foreach (string host in new[] { "pc1", "pc2" }) Exec("INSERT INTO tblHostDetails (HostName) VALUES (@p0)", host);
            foreach (string group in new[] { "labs", "office" }) Exec("INSERT INTO tblHostGroups (HostGroupName) VALUES (@p0)", group);
            OnForm(() =>
            {
                Tab("tabHostAndGroupList");
                // Both hosts are linked to office, the second host group inserted, so both rows
                // carry HostGroupId 2.
                Pick("lBoxHostName", "pc1", "pc2");
                Pick("lBoxHostGroup", "office");
                Save();
                Assert.Equal(new[] { "pc1|2", "pc2|2" }, Rows("SELECT HostName, HostGroupId FROM tblUserNameHostGroup"));
                Assert.Equal(new[] { "pc1|office", "pc2|office" }, GridRows("Host Name", "Host Group Name"));
            });
        }

        // ---- Update from Wildcards ----

        [Fact]
        public void UpdateFromWildcards_NewLinksShowWhenTheViewIsReloaded()
        {
            // The rule lic* matches the first two servers and not the third.
            foreach (string server in new[] { "lic01", "lic02", "srvA" }) Exec("INSERT INTO tblServerNames (ServerName) VALUES (@p0)", server);
            Exec("INSERT INTO tblServerGroups (ServerGroupName) VALUES (@p0)", "EU");
            Exec("INSERT INTO tblWildcard (ItemType, Wildcard, ItemGroup) VALUES (@p0, @p1, @p2)", "Server", "lic*", "EU");
            OnForm(() =>
            {
                Click("btnServerAndGroup");
                // Before the update, no server is linked to a group.
                Assert.Equal(new[] { "lic01|", "lic02|", "srvA|" }, GridRows("Server Name", "Server Group Name"));
                // The update raises no prompt, and the grid does not change until the view is
                // opened again.
                Press("btnWildcard");
                Assert.Empty(messages);
                Click("btnServerAndGroup");
                // Reopening the view shows the two matching servers linked to EU and the third
                // still unlinked.
                Assert.Equal(new[] { "lic01|EU", "lic02|EU", "srvA|" }, GridRows("Server Name", "Server Group Name"));
            });
        }

        /// <summary>The view names the missing table in one message and shows no rows. The code swaps in
        /// "'tblWildcard'- Table not found in Data base." only when the exception's Message is exactly
        /// "Invalid object name 'tblWildcard'."; Mono's SqlClient repeats the server's text in Message
        /// ("X\nX"), so under Mono the raw text is shown.</summary>
        [Fact]
        public void WildcardView_MissingTblWildcard_ReportsTheTable()
        {
            // Dropping the table makes the wildcard view's query fail.
            Exec("DROP TABLE tblWildcard");
            OnForm(() =>
            {
                Click("btnWildCardUser");
                // Assert.Single also fails if a second message follows the error.
                Assert.Contains("tblWildcard", Assert.Single(messages));
                Assert.Empty(Grid.DataRows);
            });
        }

        // ---- Exit / closing the window ----

        [Fact]
        public void Exit_WithUnsavedChanges_AsksAndYesSaves()
        {
            // No answer is set here. The test expects the save prompt's reply to store the typed
            // row and then hide the form.
            OnForm(() =>
            {
                Click("btnUser");
                Type(("User Name", "zoe"));
                // Exit raises the save prompt only because the typed row is still unsaved.
                Click("btnExit");
                Assert.Equal(new[] { "Do you want to save the changes?" }, messages);
                Assert.Equal(new[] { "zoe" }, Rows("SELECT UserName FROM tblUserDetails"));
                Assert.False(form.Visible);
            });
        }

        /// <summary>
        /// Closing the form directly raises the same prompt as Exit. Answering No leaves the typed
        /// host out of the database, and the form ends up disposed.
        /// </summary>
        [Fact]
        public void ClosingTheWindow_WithUnsavedChanges_AsksAndNoLeavesTheDatabase()
        {
            OnForm(() =>
            {
                Click("btnHost");
                Type(("Host Name", "pc9"));
                answer = text => DialogResult.No;
                form.Close();
                Assert.Equal(new[] { "Do you want to save the changes?" }, messages);
                Assert.Empty(Rows("SELECT HostName FROM tblHostDetails"));
                Assert.True(form.IsDisposed);
            });
        }

        // ---- width spinners ----

        [Fact]
        public void WidthSpinners_ResizeTheListBoxes_Within115To500()
        {
            // The first list box starts 245 wide. Setting the user-group spinner to 300 makes its
            // list box 300 wide and its ribbon bar 313, 13 wider. The value 501 lies above the 500
            // limit, so the width stays 300.
            OnForm(() =>
            {
                Assert.Equal(245, Field<ListBox>("lBoxServerName").Width);
                Field<IntegerInput>("IntInputUserGroup").Value = 300;
                Assert.Equal(300, Field<ListBox>("lBoxUserGroup").Width);
                Assert.Equal(313, Field<RibbonBar>("ribBarUserGroup").Width);
                Field<IntegerInput>("IntInputUserGroup").Value = 501;
                Assert.Equal(300, Field<ListBox>("lBoxUserGroup").Width);
            });
        }
    }
}
