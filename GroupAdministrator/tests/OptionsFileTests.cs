/*
 * Tests Read from Options File on the user and host sides of frmGroupAdmin. Each test seeds
 * tables, picks a ribbon tab and view, and calls ReadOptionsFile. That helper writes the text to a
 * temporary .OPT file and answers the program's file dialog with it. Assertions check the grid
 * right after reading and the tables after Save. As the expected rows show, GROUP and USER_GROUP
 * lines feed the user views, HOST_GROUP lines feed the host views, and other lines add nothing.
 */
using DevComponents.DotNetBar;
using Xunit;

namespace GroupAdministrator.Tests
{
    /// <summary>Read from Options File on the User and Host tabs: the file is picked in the program's own file
    /// dialog (answered as the user does), read into the view's grid, and Save writes what was read.</summary>
    public class OptionsFileTests : GroupAdminFormTest
    {
        public OptionsFileTests(StandInFixture fixture) : base(fixture) { }

        [Fact]
        public void UserView_ReadsTheMembersOfGroupLines_SkipsNamesShown_SaveWritesThem()
        {
            Exec("INSERT INTO tblUserDetails (UserName, UserDescription1) VALUES (@p0, @p1)", "alice", "Dev");
            OnForm(() =>
            {
                Tab("tabUser");
                Click("btnUser");
                // The token after the keyword is the group and the rest are members. The user view
                // takes the members from GROUP and USER_GROUP lines. The existing alice row keeps
                // "Dev" and is not added twice, while the HOST_GROUP line is ignored.
                ReadOptionsFile("btnUserReadFromOptionFile", "GROUP dev alice carol\nUSER_GROUP qa dave\nHOST_GROUP labs pc1\n");
                Assert.Equal(new[] { "alice|Dev", "carol|", "dave|" }, GridRows("User Name", "User Description1"));
                Save();
                Assert.Equal(new[] { "alice|Dev", "carol|", "dave|" }, Rows("SELECT UserName, UserDescription1 FROM tblUserDetails"));
                // Saving the user view writes users only; the group names read from the file
                // create no tblGroups rows.
                Assert.Empty(Rows("SELECT GroupName FROM tblGroups"));
            });
        }

        [Fact]
        public void UserGroupView_ReadsGroupNames_SaveWritesThem()
        {
            Exec("INSERT INTO tblGroups (GroupName, GroupDescription) VALUES (@p0, @p1)", "dev", "developers");
            OnForm(() =>
            {
                Tab("tabUser");
                Click("btnUserGroup");
                // The line with two spaces after GROUP adds no group, as the expected grid shows;
                // dev keeps its stored description.
                ReadOptionsFile("btnUserReadFromOptionFile", "GROUP dev x\nUSER_GROUP qa y\nGROUP  spaced z\n");
                Assert.Equal(new[] { "dev|developers", "qa|" }, GridRows("User Group Name", "User Group Description"));
                Save();
                // The existing dev row gets GroupId 1 and the new qa row gets 2, with MaxLic 0.
                Assert.Equal(new[] { "1|dev|developers|0", "2|qa||0" }, Rows("SELECT GroupId, GroupName, GroupDescription, MaxLic FROM tblGroups"));
                Assert.Empty(Rows("SELECT UserName FROM tblUserDetails"));
            });
        }

        [Fact]
        public void HostAndHostGroupViews_ReadHostGroupLines_SaveWritesThem()
        {
            const string file = "HOST_GROUP labs pc1 pc2\nGROUP dev alice\n";
            OnForm(() =>
            {
                Tab("tabHost");
                Click("btnHost");
                // The same text read in the host view yields members pc1 and pc2, and in the host
                // group view it yields the group name labs. The GROUP line is ignored in both.
                ReadOptionsFile("btnHostReadFromOptionFile", file);
                Assert.Equal(new[] { "pc1", "pc2" }, GridRows("Host Name"));
                Save();
                Assert.Equal(new[] { "pc1", "pc2" }, Rows("SELECT HostName FROM tblHostDetails"));
                Click("btnHostGroup");
                ReadOptionsFile("btnHostReadFromOptionFile", file);
                Assert.Equal(new[] { "labs" }, GridRows("Host Group Name"));
                Save();
                Assert.Equal(new[] { "1|labs" }, Rows("SELECT HostGroupId, HostGroupName FROM tblHostGroups"));
            });
        }

        [Fact]
        public void UserListsTab_ReadsUserGroupPairs_SaveWritesUsersGroupsAndLinks()
        {
            Exec("INSERT INTO tblUserDetails (UserName) VALUES (@p0)", "erin");
            Exec("INSERT INTO tblGroups (GroupName) VALUES (@p0)", "dev");
            OnForm(() =>
            {
                Tab("tabUserAndGroupList");
                // The lists tab reads one row per user and group pair, and reading disables
                // ribBarUserName.
                ReadOptionsFile("btnUserListRFOptionFile", "GROUP dev alice bob\nUSER_GROUP qa carol\n");
                Assert.Equal(new[] { "alice|dev", "bob|dev", "carol|qa" }, GridRows("User Name", "User Group Name"));
                Assert.False(Field<RibbonBar>("ribBarUserName").Enabled);
                Save();
                // Save adds only users not yet stored and keeps erin. It creates qa as GroupId 2
                // beside the existing dev, and links each user by GroupId rather than by group
                // name.
                Assert.Equal(new[] { "alice", "bob", "carol", "erin" }, Rows("SELECT UserName FROM tblUserDetails"));
                Assert.Equal(new[] { "1|dev", "2|qa" }, Rows("SELECT GroupId, GroupName FROM tblGroups"));
                Assert.Equal(new[] { "alice|1", "bob|1", "carol|2" }, Rows("SELECT UserName, GroupId FROM tblUserNameGroup"));
                Assert.Equal(new[] { "alice|dev", "bob|dev", "carol|qa", "erin|" }, GridRows("User Name", "User Group Name"));
            });
        }

        [Fact]
        public void HostListsTab_ReadsHostGroupPairs_SaveWritesHostsGroupsAndLinks()
        {
            OnForm(() =>
            {
                Tab("tabHostAndGroupList");
                // The " \" at the end of the first line continues it onto the indented next line,
                // so pc2 joins labs as well.
                ReadOptionsFile("btnHostListRFOptionFile", "HOST_GROUP labs pc1 \\\n  pc2\nGROUP dev alice\n");
                Assert.Equal(new[] { "pc1|labs", "pc2|labs" }, GridRows("Host Name", "Host Group Name"));
                Save();
                Assert.Equal(new[] { "pc1", "pc2" }, Rows("SELECT HostName FROM tblHostDetails"));
                Assert.Equal(new[] { "pc1|1", "pc2|1" }, Rows("SELECT HostName, HostGroupId FROM tblUserNameHostGroup"));
                Assert.Equal(new[] { "pc1|labs", "pc2|labs" }, GridRows("Host Name", "Host Group Name"));
            });
        }

        [Fact]
        public void FileWithoutGroupLines_AddsNothing()
        {
            Exec("INSERT INTO tblUserDetails (UserName) VALUES (@p0)", "alice");
            OnForm(() =>
            {
                Tab("tabUser");
                Click("btnUser");
                // A comment line, an INCLUDE line and a MAX line hold "GROUP" only in later
                // positions or after '#', so nothing is added and no message box is shown.
                ReadOptionsFile("btnUserReadFromOptionFile", "# GROUP dev bob\nINCLUDE f USER carol\nMAX 2 f GROUP dev\n");
                Assert.Equal(new[] { "alice" }, GridRows("User Name"));
                Assert.Empty(messages);
            });
        }

        /// <summary>Keywords count only at column 0 and in upper case with a space after them; a line with
        /// " \" goes on while the next lines hold a backslash, and the first line without one ends it; quotes
        /// are stripped only from such joined lines; the line is split on single spaces and empty tokens
        /// skipped.</summary>
        [Fact]
        public void Parsing_KeywordsAtColumnZero_Continuations_Quotes_Splitting()
        {
            OnForm(() =>
            {
                Tab("tabUser");
                Click("btnUser");
                ReadOptionsFile("btnUserReadFromOptionFile",
                    "GROUP g1 a1 a2\n" +
                    "  GROUP g2 indented\n" +
                    "group g3 lower\n" +
                    "USER_GROUPS g4 plural\n" +
                    "GROUP g5 \"q1\" \\\n" +
                    "  \"q2\" \\\n" +
                    "  q3\n" +
                    "GROUP g6 \"s1\"\n" +
                    "USER_GROUP g7 b1  b2\n");
                // g1 gives a1 and a2. g2 is indented, g3 is lower case and USER_GROUPS is not the
                // keyword, so those lines give nothing. g5 joins three lines and loses its quotes,
                // giving q1, q2 and q3. g6 is not joined, so "s1" keeps its quotes and sorts
                // first, since '"' precedes letters. The double space in the g7 line still gives
                // just b1 and b2.
                Assert.Equal(new[] { "\"s1\"", "a1", "a2", "b1", "b2", "q1", "q2", "q3" }, GridRows("User Name"));
            });
        }
    }
}
