/*
 * Runs the SQL the tests use to wipe and seed tables, each statement in turn on one connection
 * opened from the SqlDbConnStr connection string. The assembly attribute stops xUnit from running
 * test classes in parallel, because they all clear the same tables.
 */
using System.Configuration;
using System.Data.SqlClient;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace CsTests
{
    /// <summary>Puts the tests' rows into the database through plain SqlClient.</summary>
    public static class Db
    {
        public static string ConnStr => ConfigurationManager.ConnectionStrings["SqlDbConnStr"].ConnectionString;

        public static void Exec(params string[] sqls)
        {
            using (var cn = new SqlConnection(ConnStr))
            {
                cn.Open();
                foreach (var sql in sqls)
                    using (var cm = new SqlCommand(sql, cn)) cm.ExecuteNonQuery();
            }
        }
    }
}
