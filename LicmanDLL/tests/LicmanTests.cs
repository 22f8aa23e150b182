/*
 * Checks Licman.GetData on a small space-separated license log. Table 0 holds the parsed entries
 * and table 1 the checkouts still held. Table 2 holds checkouts paired with their returns. Table 3
 * has one row: whether the read was complete, the last row id and the text of the last line. Each
 * test gets a fresh temp file, written with the sample lines and deleted afterwards.
 */
using System;
using System.Data;
using System.IO;
using Xunit;

namespace LicmanDLL.Tests
{
    public class LicmanTests : IDisposable
    {
        /// <summary>
        /// GetTempFileName creates an empty file, which the constructor then overwrites.
        /// </summary>
        private readonly string _log = Path.GetTempFileName();

        // date time server host requesttype user process module total used
        private static readonly string[] Lines =
        {
            "12/05/09 09:55:00 LMD host2 1 bob 555 7 5 2",       // open checkout
            "12/05/09 10:00:00 LMD host1 1 alice 1234 7 5 3",    // checkout
            "",                                                  // skipped
            "12/05/09 10:10:00 LMD host1 0 alice 999 7 5 2",     // return of a process checked out before the log
            "12/05/09 10:30:00 LMD host1 0 alice 1234 7 5 1",    // return of the checkout above
        };

        public LicmanTests() { File.WriteAllLines(_log, Lines); }

        public void Dispose() { File.Delete(_log); }

        [Fact]
        public void GetData_CompleteLog_GivesEntriesHeldLicencesAndLastRow()
        {
            // A complete read starting at row id 0.
            DataSet ds = new Licman().GetData(_log, true, 0, "");

            DataTable entries = ds.Tables[0];
            // The empty line gives no entry. It also does not count toward the last row id, which
            // is 4 for the four non-empty lines.
            Assert.Equal(4, entries.Rows.Count);
            // The date's three parts come back reversed and dot-joined with the time. The server
            // field is dropped, leaving eight columns.
            Assert.Equal(new object[] { "09.05.12 09:55:00", "host2", "1", "bob", "555", "7", "5", "2" }, entries.Rows[0].ItemArray);

            // Only the open checkout is still held; the paired one is not.
            DataTable held = ds.Tables[1];
            Assert.Single(held.Rows);
            Assert.Equal("bob", held.Rows[0]["UserName"]);

            Assert.Equal(new object[] { true, 4L, Lines[4] }, ds.Tables[3].Rows[0].ItemArray);
        }

        [Fact]
        public void GetData_PairsCheckoutWithReturnOfSameHostUserProcessAndModule()
        {
            // The return of process 999 has no earlier checkout in the log, so only the process
            // 1234 pair is finished.
            DataTable finished = new Licman().GetData(_log, true, 0, "").Tables[2];

            Assert.Single(finished.Rows);
            Assert.Equal(new object[] { "09.05.12 10:00:00", "09.05.12 10:30:00", "host1", "alice", "1234", "7", "5" },
                finished.Rows[0].ItemArray);
        }

        [Fact]
        public void GetData_Incremental_ResumesAtLastRowId()
        {
            // Starting from row id 2 skips the first two non-empty lines, so the entries begin
            // with process 999. The still-open checkout is skipped too, which leaves table 1
            // empty. The completeness flag is false.
            DataSet ds = new Licman().GetData(_log, false, 2, "");
            Assert.Equal(new object[] { "999", "1234" }, new[] { ds.Tables[0].Rows[0]["ProcessNumber"], ds.Tables[0].Rows[1]["ProcessNumber"] });
            Assert.Empty(ds.Tables[1].Rows);
            Assert.Equal(new object[] { false, 4L, Lines[4] }, ds.Tables[3].Rows[0].ItemArray);

            // Starting at the last row id, 4, leaves nothing to read, and table 3 gets no row
            // either.
            ds = new Licman().GetData(_log, false, 4, "");
            Assert.Empty(ds.Tables[0].Rows);
            Assert.Empty(ds.Tables[3].Rows);
        }

        [Fact]
        public void GetData_CompleteLog_ShortFirstOrLastLine()
        {
            // A header line or a truncated line yields no held or finished row. It still counts
            // toward the last row id, so five non-empty lines give 5, and the text reported is the
            // fifth line, truncated or not.
            foreach (string[] lines in new[]
            {
                new[] { "Licman log", Lines[0], Lines[1], Lines[3], Lines[4] },        // header first
                new[] { Lines[0], Lines[1], Lines[3], Lines[4], "12/05/09 10:40:00 LMD" }, // truncated last line
            })
            {
                File.WriteAllLines(_log, lines);
                DataSet ds = new Licman().GetData(_log, true, 0, "");

                Assert.Single(ds.Tables[1].Rows);
                Assert.Equal("bob", ds.Tables[1].Rows[0]["UserName"]);
                Assert.Single(ds.Tables[2].Rows);
                Assert.Equal("1234", ds.Tables[2].Rows[0]["ProcessNumber"]);
                Assert.Equal(new object[] { true, 5L, lines[4] }, ds.Tables[3].Rows[0].ItemArray);
            }
        }
    }
}
