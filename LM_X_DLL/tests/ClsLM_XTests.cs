/*
 * Checks that ClsLM_X.GetData turns an XML license status report into a DataSet. Table 0 lists
 * features and table 1 lists their users, and each row begins with the HOST of the enclosing
 * LICENSE_PATH. Each test writes a report into its own temporary directory, which is also made the
 * current directory. The reports carry defects the parser must get past: USER elements left open
 * and a stray text line.
 */
using System;
using System.Data;
using System.IO;
using Xunit;

namespace LM_X_DLL.Tests
{
    public class ClsLM_XTests : IDisposable
    {
        /// <summary>
        /// xUnit creates a new instance for each test, so each test gets its own directory under
        /// the temp path.
        /// </summary>
        private readonly string _dir = Path.Combine(Path.GetTempPath(), "lmx" + Guid.NewGuid().ToString("N"));
        /// <summary>
        /// Captured before the constructor changes it, so Dispose can put it back.
        /// </summary>
        private readonly string _oldDir = Environment.CurrentDirectory;

        // The parser writes its repaired copy into the current directory.
        public ClsLM_XTests() { Directory.CreateDirectory(_dir); Environment.CurrentDirectory = _dir; }

        /// <summary>
        /// The old current directory is restored first because Windows will not remove a directory
        /// in use as the current one. The recursive delete also removes the parser's repaired copy.
        /// </summary>
        public void Dispose() { Environment.CurrentDirectory = _oldDir; Directory.Delete(_dir, true); }

        [Fact]
        public void GetData_GivesFeaturesAndTheirUsers()
        {
            string path = Path.Combine(_dir, "status.xml");
            File.WriteAllLines(path, new[]
            {
                "<?xml version=\"1.0\" encoding=\"UTF-8\"?>",
                "<LM-X>",
                "<LICENSE_PATH TYPE=\"NETWORK\" HOST=\"6200@lmxhost\">",
                "<FEATURE NAME=\"Solver\" VERSION=\"1.0\" USED_LICENSES=\"1\" TOTAL_LICENSES=\"5\">",
                "<USED>",
                // left open: the parser closes it
                "<USER NAME=\"alice\" HOST=\"pc1\" IP=\"127.0.0.1\" USED_LICENSES=\"1\" LOGIN_TIME=\"2024-01-02 08:00\" CHECKOUT_TIME=\"2024-01-02 08:01\">",
                "</USED>",
                "</FEATURE>",
                "Status report, this text line is dropped",
                "<FEATURE NAME=\"Mesher\" VERSION=\"1.0\" USED_LICENSES=\"0\" TOTAL_LICENSES=\"2\">",
                "</FEATURE>",
                "</LICENSE_PATH>",
                "</LM-X>",
            });

            DataSet ds = new ClsLM_X().GetData(path);

            DataTable features = ds.Tables[0];
            Assert.Equal(2, features.Rows.Count);
            // A feature row keeps HOST, NAME, USED_LICENSES and TOTAL_LICENSES as strings, in that
            // order. VERSION is not kept.
            Assert.Equal(new object[] { "6200@lmxhost", "Solver", "1", "5" }, features.Rows[0].ItemArray);
            Assert.Equal(new object[] { "6200@lmxhost", "Mesher", "0", "2" }, features.Rows[1].ItemArray);

            DataTable users = ds.Tables[1];
            // The feature with no USED block gives no user rows.
            Assert.Single(users.Rows);
            // A user row has nine columns: the two keys, then six USER attributes in order. The
            // last column is left empty as DBNull.
            Assert.Equal(new object[] { "6200@lmxhost", "Solver", "alice", "pc1", "127.0.0.1", "1", "2024-01-02 08:00", "2024-01-02 08:01", DBNull.Value },
                users.Rows[0].ItemArray);
        }

        [Fact]
        public void GetData_ReadsAnIndentedReportWithEachFeatureUnderItsOwnLicensePathHost()
        {
            string path = Path.Combine(_dir, "indented.xml");
            File.WriteAllLines(path, new[]
            {
                "<?xml version=\"1.0\" encoding=\"UTF-8\"?>",
                "<LM-X>",
                "  <LICENSE_PATH TYPE=\"NETWORK\" HOST=\"6200@hostA\">",
                "    <FEATURE NAME=\"Solver\" VERSION=\"1.0\" USED_LICENSES=\"1\" TOTAL_LICENSES=\"5\">",
                "      <USER NAME=\"alice\" HOST=\"pc1\" IP=\"127.0.0.1\" USED_LICENSES=\"1\" LOGIN_TIME=\"08:00\" CHECKOUT_TIME=\"08:01\"/>",
                "    </FEATURE>",
                "  </LICENSE_PATH>",
                "\t<LICENSE_PATH TYPE=\"NETWORK\" HOST=\"6200@hostB\">",
                "\t\t<FEATURE NAME=\"Mesher\" VERSION=\"1.0\" USED_LICENSES=\"1\" TOTAL_LICENSES=\"2\">",
                "\t\t\t<USER NAME=\"bob\" HOST=\"pc2\" IP=\"127.0.0.2\" USED_LICENSES=\"1\" LOGIN_TIME=\"09:00\" CHECKOUT_TIME=\"09:01\">",
                "\t\t</FEATURE>",
                "\t</LICENSE_PATH>",
                "</LM-X>",
            });

            DataSet ds = new ClsLM_X().GetData(path);

            DataTable features = ds.Tables[0];
            Assert.Equal(2, features.Rows.Count);
            Assert.Equal(new object[] { "6200@hostA", "Solver", "1", "5" }, features.Rows[0].ItemArray);
            Assert.Equal(new object[] { "6200@hostB", "Mesher", "1", "2" }, features.Rows[1].ItemArray);

            DataTable users = ds.Tables[1];
            Assert.Equal(2, users.Rows.Count);
            Assert.Equal(new object[] { "6200@hostA", "Solver", "alice", "pc1", "127.0.0.1", "1", "08:00", "08:01", DBNull.Value },
                users.Rows[0].ItemArray);
            Assert.Equal(new object[] { "6200@hostB", "Mesher", "bob", "pc2", "127.0.0.2", "1", "09:00", "09:01", DBNull.Value },
                users.Rows[1].ItemArray);
        }
    }
}
