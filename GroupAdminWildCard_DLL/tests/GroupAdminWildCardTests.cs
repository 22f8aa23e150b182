using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.IO;
using System.Linq;
using FlexReport.TestSupport;
using GroupAdminWildCard_DLL;
using Xunit;

// DatabaseFactory reads the AppDomain's config file, which every test here rewrites: one test at a time.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace GroupAdminWildCard.Tests
{
    public sealed class StandInFixture : IDisposable
    {
        public readonly SqlStandIn Sql = SqlStandIn.Start();
        public void Dispose() { Sql.Dispose(); }
    }

    public class GroupAdminWildCardTests : IClassFixture<StandInFixture>, IDisposable
    {
        private readonly SqlStandIn sql;
        private readonly string configFile = AppDomain.CurrentDomain.SetupInformation.ConfigurationFile;
        private readonly string savedConfig;

        public GroupAdminWildCardTests(StandInFixture fixture)
        {
            sql = fixture.Sql;
            savedConfig = File.Exists(configFile) ? File.ReadAllText(configFile) : null;
        }

        public void Dispose()
        {
            if (savedConfig != null) File.WriteAllText(configFile, savedConfig); else File.Delete(configFile);
        }

        [Fact]
        public void Process_AddsEachMatchToItsGroup_AndASecondRunAddsNothing()
        {
            string db = NewDatabase();
            sql.Exec(db, "INSERT INTO tblGroups (GroupName) VALUES (@p0)", "Engineers");
            sql.Exec(db, "INSERT INTO tblHostGroups (HostGroupName) VALUES (@p0)", "Lab");
            foreach (string app in new[] { "CADRA", "ACAD" }) sql.Exec(db, "INSERT INTO tblAppName (AppName) VALUES (@p0)", app);
            foreach (string user in new[] { "john", "joan" }) sql.Exec(db, "INSERT INTO tblUserDetails (UserName) VALUES (@p0)", user);
            sql.Exec(db, "INSERT INTO tblHostDetails (HostName, HostIPv4) VALUES (@p0, @p1)", "ws1", "10.0.0.7");
            sql.Exec(db, "INSERT INTO tblHostDetails (HostName, HostIPv4) VALUES (@p0, @p1)", "ws2", "10.0.1.7");
            foreach (string server in new[] { "flicserver", "db01" }) sql.Exec(db, "INSERT INTO tblServerNames (ServerName) VALUES (@p0)", server);
            AddWildcard(db, "Feature", "CAD*", "CAD tools");
            AddWildcard(db, "User", "j?hn", "Engineers");
            AddWildcard(db, "HostIPv4", "10.0.0.*", "Lab");
            AddWildcard(db, "Server", "*lic*", "Licence servers");
            string groupId = sql.Rows(db, "SELECT GroupId FROM tblGroups").Single();
            string hostGroupId = sql.Rows(db, "SELECT HostGroupId FROM tblHostGroups").Single();

            for (int run = 1; run <= 2; run++)
            {
                new GroupAdminWildCard_DLL.GroupAdminWildCard().GroupAdminWildcardProcess();

                Assert.Equal(new[] { "CADRA|CAD tools" }, sql.Rows(db, "SELECT AppName, AppGroupName FROM tblAppGroupsJunction"));
                Assert.Equal(new[] { "john|" + groupId }, sql.Rows(db, "SELECT UserName, GroupId FROM tblUserNameGroup"));
                Assert.Equal(new[] { "ws1|" + hostGroupId }, sql.Rows(db, "SELECT HostName, HostGroupId FROM tblUserNameHostGroup"));
                Assert.Equal(new[] { "flicserver|Licence servers" }, sql.Rows(db, "SELECT ServerName, ServerGroupName FROM tblServerGroupsJunction"));
            }
        }

        // The matching rules, each group of rules as Feature patterns over one set of names; every pattern
        // gets its own group, and each group's members are what the pattern matched. (The names are keys under
        // SQL Server's case-insensitive collation, so no two of them differ in case only.)

        [Fact]
        public void QuestionMarkOnly_MatchesAnyOneCharacter_SameLength_CaseSensitive()
        {
            var matched = MatchFeatures(new[] { "ABC", "AxC", "aYc", "ABCD" }, "A?C");
            Assert.Equal("ABC,AxC", matched["A?C"]);
        }

        [Fact]
        public void StarOnly_OneStar_SuffixAndPrefixSuffix_IgnoreCase()
        {
            // "prefix*" is the job's own rule ("CAD*", above).
            var matched = MatchFeatures(new[] { "FLEXLIC", "licserver", "abxyz", "ABYZ", "abz" }, "*lic", "ab*yz", "ab*cdefgh", "*", "***");
            Assert.Equal("FLEXLIC", matched["*lic"]);
            Assert.Equal("ABYZ,abxyz", matched["ab*yz"]);
            Assert.Equal("", matched["ab*cdefgh"]);   // a suffix longer than the name fails it, and the run goes on
            Assert.Equal("ABYZ,FLEXLIC,abxyz,abz,licserver", matched["*"]);   // stars alone match every name
            Assert.Equal("ABYZ,FLEXLIC,abxyz,abz,licserver", matched["***"]);
        }

        [Fact]
        public void StarOnly_TwoStars_InnerWordCaseSensitive_EndsIgnoreCase()
        {
            // "*word*" is the job's own rule ("*lic*", above).
            var matched = MatchFeatures(new[] { "amidxEND", "aMIDend", "PREmidx", "premix" }, "*mid*end", "pre*mid*", "A*mid*end");
            Assert.Equal("amidxEND", matched["*mid*end"]);
            Assert.Equal("PREmidx", matched["pre*mid*"]);
            Assert.Equal("amidxEND", matched["A*mid*end"]);
        }

        [Fact]
        public void StarOnly_ThreeOrMoreStars_EveryWordMustOccur()
        {
            var matched = MatchFeatures(new[] { "xkym", "xkyn", "pxaybs", "xcydz", "qxeyf", "xqef" },
                "*k*m*", "p*a*b*s", "*c*d*z", "q*e*f*", "*k*longerword*");
            Assert.Equal("xkym", matched["*k*m*"]);
            Assert.Equal("", matched["*k*longerword*"]);   // a word longer than the name fails it
            Assert.Equal("pxaybs", matched["p*a*b*s"]);
            Assert.Equal("xcydz", matched["*c*d*z"]);
            Assert.Equal("qxeyf", matched["q*e*f*"]);
        }

        [Fact]
        public void StarAndQuestionMark_QuestionMarkPartsCaseSensitive()
        {
            var matched = MatchFeatures(new[] { "CADRA", "cadre", "barlok", "barlin", "mexy", "mexa", "asetb", "aset", "asexb", "awbgxhc", "abgxhc", "xyzq", "aq" },
                "C?D*", "*l?k", "m?*Y", "*s?t*", "*w*g?h*", "*x?z*q*", "C?D*R*a", "*?DR*");
            Assert.Equal("CADRA", matched["C?D*"]);
            Assert.Equal("barlok", matched["*l?k"]);
            Assert.Equal("mexy", matched["m?*Y"]);
            Assert.Equal("aset,asetb", matched["*s?t*"]);   // the ?-word may end the name
            Assert.Equal("awbgxhc", matched["*w*g?h*"]);
            Assert.Equal("xyzq", matched["*x?z*q*"]);      // a ?-word that is not found fails the name
            Assert.Equal("CADRA", matched["C?D*R*a"]);     // prefix, inner word and suffix
            Assert.Equal("CADRA", matched["*?DR*"]);       // a ?-word that starts with '?'
        }

        /// <summary>Runs the process over Feature names with one group per pattern (named as the pattern);
        /// returns each pattern's members, sorted and comma-separated.</summary>
        private Dictionary<string, string> MatchFeatures(string[] names, params string[] patterns)
        {
            string db = NewDatabase();
            foreach (string name in names) sql.Exec(db, "INSERT INTO tblAppName (AppName) VALUES (@p0)", name);
            foreach (string pattern in patterns) AddWildcard(db, "Feature", pattern, pattern);

            new GroupAdminWildCard_DLL.GroupAdminWildCard().GroupAdminWildcardProcess();

            var pairs = sql.Rows(db, "SELECT AppGroupName, AppName FROM tblAppGroupsJunction").Select(r => r.Split('|')).ToList();
            return patterns.ToDictionary(p => p, p => string.Join(",",
                pairs.Where(r => r[0] == p).Select(r => r[1]).OrderBy(n => n, StringComparer.Ordinal)));
        }

        /// <summary>A fresh database on the stand-in, made the default database of this AppDomain's config.</summary>
        private string NewDatabase()
        {
            string db = "wc" + Guid.NewGuid().ToString("N").Substring(0, 12);
            sql.WriteSuiteConfig(configFile, db);
            return db;
        }

        private void AddWildcard(string db, string itemType, string wildcard, string itemGroup)
        {
            sql.Exec(db, "INSERT INTO tblWildcard (ItemType, Wildcard, ItemGroup) VALUES (@p0, @p1, @p2)", itemType, wildcard, itemGroup);
        }
    }
}
