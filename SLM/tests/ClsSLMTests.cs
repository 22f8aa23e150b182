/*
 * Checks ClsSLM.ReadData against small usage logs written to a temporary file. OutPut1 holds one
 * row per session (host, user, key, checkout time, check-in time). OutPut4 holds the users left
 * with an open checkout. OutPut3 holds one row with the flag, the file's line count and its last
 * line. Both the space-separated and the comma-separated layouts are read whole and resumed.
 */
using System;
using System.Data;
using System.IO;
using Xunit;

namespace SLM.Tests
{
    /// <summary>
    /// xUnit makes a new instance for each test, so each test gets its own temp file from the field
    /// initializer, and Dispose deletes it.
    /// </summary>
    public class ClsSLMTests : IDisposable
    {
        private readonly string _log = Path.GetTempFileName();

        public void Dispose() { File.Delete(_log); }

        // Space format: weekday month day time year at 3..7, host at 9-10, operation at 11, user at 14, key at 15.
        private string WriteSpaceLog()
        {
            // After the comment line, the first and third lines share host, user and key and pair
            // into one session, and the second stays open.
            File.WriteAllLines(_log, new[]
            {
                "# usage log of the licence server",                                   // skipped
                "0 1 SRV Mon Mar 04 10:15:00 2013 : host1 FEAT 0 5 1 alice KEY1",      // checkout
                "0 2 SRV Mon Mar 04 10:20:00 2013 : host2 FEAT 0 5 2 bob KEY2",        // open checkout
                "0 3 SRV Mon Mar 04 11:00:00 2013 : host1 FEAT 2 5 1 alice KEY1",      // its check-in
            });
            return _log;
        }

        [Fact]
        public void ReadData_CompleteLog_GivesSessionsCurrentUsersAndLastRow()
        {
            // With true and 0, ReadData reads the whole file from its first line.
            DataSet ds = new ClsSLM().ReadData(WriteSpaceLog(), true, 0, "");

            DataTable sessions = ds.Tables["OutPut1"];
            Assert.Equal(2, sessions.Rows.Count);
            // Host is fields 9 and 10 joined by a space, and a missing time comes back as DBNull.
            Assert.Equal(new object[] { "host1 FEAT", "alice", "KEY1", new DateTime(2013, 3, 4, 10, 15, 0), new DateTime(2013, 3, 4, 11, 0, 0) },
                sessions.Rows[0].ItemArray);
            Assert.Equal(new object[] { "host2 FEAT", "bob", "KEY2", new DateTime(2013, 3, 4, 10, 20, 0), DBNull.Value },
                sessions.Rows[1].ItemArray);

            DataTable current = ds.Tables["OutPut4"];
            Assert.Single(current.Rows);
            Assert.Equal("bob", current.Rows[0]["UserName"]);

            // 4 is the file's line count, comment included. Passing it back as the start makes
            // ReadData find nothing new, as the incremental test shows.
            Assert.Equal(new object[] { true, 4L, File.ReadAllLines(_log)[3] }, ds.Tables["OutPut3"].Rows[0].ItemArray);
        }

        [Fact]
        public void ReadData_CommaFormatAfterBanner_PairsCheckoutWithCheckin()
        {
            // After the banner, the operation is the second comma field (1 checkout, 2 check-in).
            // Host, key and user are fields 4, 6 and 7, so the host column carries no feature
            // name.
            File.WriteAllLines(_log, new[]
            {
                "Sentinel Protection Server 7.3 started",
                "1,1,0,Mon Mar 4 10:15:00 2013,host1,x,KEY1,alice",   // checkout
                "1,1,0,Mon Mar 4 10:20:00 2013,host2,x,KEY2,bob",     // open checkout
                "1,2,0,Mon Mar 4 11:00:00 2013,host1,x,KEY1,alice",   // its check-in
            });

            DataTable sessions = new ClsSLM().ReadData(_log, true, 0, "").Tables["OutPut1"];

            Assert.Equal(2, sessions.Rows.Count);
            Assert.Equal(new object[] { "host1", "alice", "KEY1", new DateTime(2013, 3, 4, 10, 15, 0), new DateTime(2013, 3, 4, 11, 0, 0) },
                sessions.Rows[0].ItemArray);
            Assert.Equal("bob", sessions.Rows[1]["UserName"]);
            Assert.Equal(DBNull.Value, sessions.Rows[1]["Data_In"]);
        }

        [Fact]
        public void ReadData_Incremental_ResumesAtLastRowId()
        {
            WriteSpaceLog();

            // A start of 2 skips the comment and alice's checkout, so only bob's checkout and
            // alice's check-in are read.
            DataSet ds = new ClsSLM().ReadData(_log, false, 2, "");
            DataTable sessions = ds.Tables["OutPut1"];
            Assert.Equal(2, sessions.Rows.Count);
            Assert.Equal("bob", sessions.Rows[0]["UserName"]);
            // The check-in whose checkout was read before stands alone.
            Assert.Equal(new object[] { "host1 FEAT", "alice", "KEY1", DBNull.Value, new DateTime(2013, 3, 4, 11, 0, 0) },
                sessions.Rows[1].ItemArray);
            // The flag echoes false, but the count and last line are still those of the whole
            // file.
            Assert.Equal(new object[] { false, 4L, File.ReadAllLines(_log)[3] }, ds.Tables["OutPut3"].Rows[0].ItemArray);

            // With nothing left to read, the data set has no tables at all.
            Assert.Empty(new ClsSLM().ReadData(_log, false, 4, "").Tables);
        }

        [Fact]
        public void ReadData_Incremental_CommaFormatBannerBeforeResumeIndex()
        {
            File.WriteAllLines(_log, new[]
            {
                "Sentinel Protection Server 7.3 started",
                "1,1,0,Mon Mar 4 10:15:00 2013,host1,x,KEY1,alice",   // checkout
                "1,2,0,Mon Mar 4 11:00:00 2013,host1,x,KEY1,alice",   // its check-in
            });

            // A start of 1 skips only the banner, and the lines are still read in the comma layout
            // and paired.
            DataTable sessions = new ClsSLM().ReadData(_log, false, 1, "").Tables["OutPut1"];

            Assert.Single(sessions.Rows);
            Assert.Equal(new object[] { "host1", "alice", "KEY1", new DateTime(2013, 3, 4, 10, 15, 0), new DateTime(2013, 3, 4, 11, 0, 0) },
                sessions.Rows[0].ItemArray);
        }

        [Fact]
        public void ReadData_StatusLineBadOpenDateAndKeyInsideLongerKey()
        {
            // The status line gives no row. The unreadable time 25:99 leaves both of carol's times
            // null but keeps her open. Bob's KEY12 check-in does not close alice's KEY1, although
            // KEY1 is a prefix of it.
            File.WriteAllLines(_log, new[]
            {
                "Log started Mon Mar 04 10:00:00 2013",                                 // status line, few fields
                "0 1 SRV Mon Mar 04 10:15:00 2013 : host1 FEAT 0 5 1 alice KEY1",      // open checkout
                "0 2 SRV Mon Mar 04 25:99:00 2013 : host2 FEAT 0 5 2 carol KEY2",      // open checkout, bad date
                "0 3 SRV Mon Mar 04 11:00:00 2013 : host1 FEAT 2 5 1 bob KEY12",       // check-in of another key
            });

            DataSet ds = new ClsSLM().ReadData(_log, true, 0, "");

            DataTable sessions = ds.Tables["OutPut1"];
            Assert.Equal(3, sessions.Rows.Count);
            Assert.Equal(new object[] { "host1 FEAT", "alice", "KEY1", new DateTime(2013, 3, 4, 10, 15, 0), DBNull.Value },
                sessions.Rows[0].ItemArray);
            Assert.Equal(new object[] { "host2 FEAT", "carol", "KEY2", DBNull.Value, DBNull.Value }, sessions.Rows[1].ItemArray);
            Assert.Equal(new object[] { "host1 FEAT", "bob", "KEY12", DBNull.Value, new DateTime(2013, 3, 4, 11, 0, 0) },
                sessions.Rows[2].ItemArray);
            // Open checkouts come in log order, and carol is included despite her bad time.
            Assert.Equal(new object[] { "alice", "carol" },
                new[] { ds.Tables["OutPut4"].Rows[0]["UserName"], ds.Tables["OutPut4"].Rows[1]["UserName"] });
        }
    }
}
