/*
 * Checks Vertex.GetData against a status report written to a temporary file. The available-licence
 * list gives each feature and its count, and each usage line under a feature adds a row. The
 * columns are feature, count, user, host, IP address and port, all as strings.
 */
using System;
using System.Data;
using System.IO;
using Xunit;

namespace VertexDLL.Tests
{
    public class VertexTests : IDisposable
    {
        private readonly string _log = Path.GetTempFileName();

        public void Dispose() { File.Delete(_log); }

        [Fact]
        public void GetData_GivesUsersPerFeatureAndARowForUnusedFeatures()
        {
            // A feature with no usage lines still gets one row with empty user columns.
            File.WriteAllLines(_log, new[]
            {
                "Licence server status",                                  // skipped
                "Total number of available licenses:",
                "FeatA 5",
                "FeatB 2",
                "Current license usage:",
                "FeatA:",
                "  1 license: DOM\\alice, pc1.example.com(127.0.0.1:42)",
                "  1 license: <userUnknown>, pc2(127.0.0.2:43)",
            });

            DataTable table = new Vertex().GetData(_log).Tables[0];

            Assert.Equal(3, table.Rows.Count);
            // The domain before the backslash and everything after the host name's first dot are
            // dropped. IP and port are split at the colon inside the parentheses.
            Assert.Equal(new object[] { "FeatA", "5", "alice", "pc1", "127.0.0.1", "42" }, table.Rows[0].ItemArray);
            // The <userUnknown> placeholder becomes UserUnknown.
            Assert.Equal(new object[] { "FeatA", "5", "UserUnknown", "pc2", "127.0.0.2", "43" }, table.Rows[1].ItemArray);
            Assert.Equal(new object[] { "FeatB", "2", "", "", "", "" }, table.Rows[2].ItemArray);
        }

        [Fact]
        public void GetData_ReadsAnIndentedFirstFeatureAndSkipsAShortUsageLine()
        {
            File.WriteAllLines(_log, new[]
            {
                "Total number of available licenses:",
                "  FeatA 5",
                "  FeatB 2",
                "Current license usage:",
                "FeatA:",
                "  1 license: DOM\\alice, pc1(127.0.0.1:42)",
                "FeatC:",                                                 // not among the available licenses
                "FeatB:",
                "  1 license: DOM\\bob, pc2(127.0.0.2:43)",
            });

            DataTable table = new Vertex().GetData(_log).Tables[0];

            // FeatC has no available-licence line and gives no row. FeatB has a user, so it gets
            // no empty row.
            Assert.Equal(2, table.Rows.Count);
            Assert.Equal(new object[] { "FeatA", "5", "alice", "pc1", "127.0.0.1", "42" }, table.Rows[0].ItemArray);
            Assert.Equal(new object[] { "FeatB", "2", "bob", "pc2", "127.0.0.2", "43" }, table.Rows[1].ItemArray);
        }
    }
}
