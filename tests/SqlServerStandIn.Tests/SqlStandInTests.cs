using System;
using System.Data;
using System.Data.SqlClient;
using FlexReport.TestSupport;
using Xunit;

namespace FlexReport.SqlServerStandIn.Tests
{
    /// <summary>The statement shapes the suite sends, through Mono's own SqlClient, against the stand-in.</summary>
    public sealed class SqlStandInTests : IClassFixture<SqlStandInTests.Server>
    {
        public sealed class Server : IDisposable
        {
            public readonly SqlStandIn StandIn = SqlStandIn.Start();
            public void Dispose() => StandIn.Dispose();
        }

        private readonly SqlStandIn standIn;
        public SqlStandInTests(Server server) { standIn = server.StandIn; }

        /// <summary>
        /// ConnectionString already ends with ';', so appending the option still gives a
        /// well-formed connection string.
        /// </summary>
        private SqlConnection Open(string database)
        {
            // The programs append MultipleActiveResultSets=True to their connection strings.
            var connection = new SqlConnection(standIn.ConnectionString(database) + "MultipleActiveResultSets=True;");
            connection.Open();
            return connection;
        }

        /// <summary>
        /// ExecuteScalar returns the first column of the first row, or null when there is no row;
        /// tx must be passed while the connection has an open transaction.
        /// </summary>
        private static object Scalar(SqlConnection c, string sql, SqlTransaction tx = null) => new SqlCommand(sql, c, tx).ExecuteScalar();

        [Fact]
        public void BatchAndParameterisedStatementsStoreAndReadTypedValues()
        {
            using (var c = Open("Statements"))
            {
                // The database is new, so the table has no rows and the result is null.
                Assert.Null(Scalar(c, "SELECT TOP(1) * FROM tblUserDetails"));
                // ExecuteNonQuery counts only the inserted row, so the batch reports 1 even though
                // it starts with a SET statement.
                Assert.Equal(1, new SqlCommand("SET LANGUAGE us_english; INSERT INTO log (ServerName,[DateTime],AppName,MaxLic,UsedLic,Linger) Values ('srv','2024-05-01 10:00','feat',5,2,0)", c).ExecuteNonQuery());

                var insert = new SqlCommand("INSERT INTO tblUserDetails (UserName,UserDescription1) VALUES (@UserName,@Description)", c);
                insert.Parameters.AddWithValue("@UserName", "bob");
                insert.Parameters.AddWithValue("@Description", "first");
                Assert.Equal(1, insert.ExecuteNonQuery());
                // The test expects UserName to be the table's first column, so TOP(1) * yields
                // "bob".
                Assert.Equal("bob", Scalar(c, "SELECT TOP(1) * FROM tblUserDetails"));

                var select = new SqlCommand("SELECT [DateTime], MaxLic FROM log WHERE AppName=@AppName AND [DateTime] >= @From", c);
                select.Parameters.AddWithValue("@AppName", "feat");
                select.Parameters.AddWithValue("@From", new DateTime(2024, 5, 1, 10, 0, 0));
                using (var reader = select.ExecuteReader())
                {
                    Assert.True(reader.Read());
                    Assert.Equal(new DateTime(2024, 5, 1, 10, 0, 0), reader[0]);
                    // MaxLic comes back as a boxed int, which is why it equals the literal 5.
                    Assert.Equal(5, reader[1]);
                }
                Assert.Equal(1, Scalar(c, "SELECT COUNT(UserName) FROM tblUserDetails"));
            }
        }

        [Fact]
        public void ErrorsCarrySqlServerNumbersAndLeaveTheConnectionUsable()
        {
            using (var c = Open("Errors"))
            {
                new SqlCommand("INSERT INTO tblAppName (AppName,NoLog) VALUES ('feat',0)", c).ExecuteNonQuery();
                var duplicate = Assert.Throws<SqlException>(() => new SqlCommand("INSERT INTO tblAppName (AppName,NoLog) VALUES ('feat',0)", c).ExecuteNonQuery());
                // 2627 is SQL Server's number for a primary key or unique constraint violation.
                Assert.Equal(2627, duplicate.Number);

                var missing = Assert.Throws<SqlException>(() => Scalar(c, "SELECT ItemType FROM tblMissing"));
                // 208 is SQL Server's number for an unknown table or view.
                Assert.Equal(208, missing.Number);
                Assert.Equal("Invalid object name 'tblMissing'.", missing.Errors[0].Message);

                // A count of 1 shows that the failed insert added nothing and the connection still
                // runs statements.
                Assert.Equal(1, Scalar(c, "SELECT COUNT(*) FROM tblAppName"));
            }
        }

        [Fact]
        public void RolledBackTransactionLeavesNothingAndCommittedOneStays()
        {
            using (var c = Open("Transactions"))
            {
                // Rollback discards 'gone', so only 'kept' remains and the count is 1.
                var rolledBack = c.BeginTransaction(IsolationLevel.ReadUncommitted);
                new SqlCommand("INSERT INTO tblServerNames (ServerName) VALUES ('gone')", c, rolledBack).ExecuteNonQuery();
                rolledBack.Rollback();

                var committed = c.BeginTransaction(IsolationLevel.ReadUncommitted);
                new SqlCommand("INSERT INTO tblServerNames (ServerName) VALUES ('kept')", c, committed).ExecuteNonQuery();
                committed.Commit();

                Assert.Equal("kept", Scalar(c, "SELECT ServerName FROM tblServerNames"));
                Assert.Equal(1, Scalar(c, "SELECT COUNT(*) FROM tblServerNames"));
            }
        }
    }
}
