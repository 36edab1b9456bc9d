// Stand-in for Microsoft SQL Server: the T-SQL functions and operators that the project's SQL uses,
// made in PostgreSQL, and the schema's spelling of names kept across restarts.
using Npgsql;

namespace SqlServerStandIn;

static class Compat
{
    /// <summary>
    /// dbo.replicate gives an empty string for a negative count, as PostgreSQL's repeat does,
    /// unlike SQL Server's REPLICATE, which gives NULL. dbo.len takes text only, where SQL Server's
    /// LEN also converts a number given to it.
    /// </summary>
    const string Sql = """
        CREATE SCHEMA IF NOT EXISTS dbo;
        CREATE SCHEMA IF NOT EXISTS standin;
        CREATE TABLE IF NOT EXISTS standin.names(lower text PRIMARY KEY, spelled text NOT NULL);
        DO $$BEGIN EXECUTE format('ALTER DATABASE %I SET search_path = dbo, public', current_database()); END$$;
        SET search_path = dbo, public;
        DO $$BEGIN
          IF NOT EXISTS (SELECT 1 FROM pg_operator WHERE oprname = '+' AND oprleft = 'text'::regtype AND oprright = 'text'::regtype) THEN
            CREATE OPERATOR dbo.+ (LEFTARG = text, RIGHTARG = text, FUNCTION = textcat);
          END IF;
        END$$;
        CREATE OR REPLACE FUNCTION dbo.intlike(int, text) RETURNS bool LANGUAGE sql IMMUTABLE AS 'SELECT $1::text LIKE $2';
        DO $$BEGIN
          IF NOT EXISTS (SELECT 1 FROM pg_operator WHERE oprname = '~~' AND oprleft = 'int'::regtype AND oprright = 'text'::regtype) THEN
            CREATE OPERATOR dbo.~~ (LEFTARG = int, RIGHTARG = text, FUNCTION = dbo.intlike);
          END IF;
        END$$;
        CREATE OR REPLACE FUNCTION dbo.textminusint(text, int) RETURNS int LANGUAGE sql IMMUTABLE AS 'SELECT $1::int - $2';
        DO $$BEGIN
          IF NOT EXISTS (SELECT 1 FROM pg_operator WHERE oprname = '-' AND oprleft = 'text'::regtype AND oprright = 'int'::regtype) THEN
            CREATE OPERATOR dbo.- (LEFTARG = text, RIGHTARG = int, FUNCTION = dbo.textminusint);
          END IF;
        END$$;
        CREATE OR REPLACE FUNCTION dbo.numlike(numeric, text) RETURNS bool LANGUAGE sql IMMUTABLE AS 'SELECT $1::text LIKE $2';
        DO $$BEGIN
          IF NOT EXISTS (SELECT 1 FROM pg_operator WHERE oprname = '~~' AND oprleft = 'numeric'::regtype AND oprright = 'text'::regtype) THEN
            CREATE OPERATOR dbo.~~ (LEFTARG = numeric, RIGHTARG = text, FUNCTION = dbo.numlike);
          END IF;
        END$$;
        CREATE OR REPLACE FUNCTION dbo.month(timestamp) RETURNS int LANGUAGE sql IMMUTABLE AS 'SELECT extract(month FROM $1)::int';
        CREATE OR REPLACE FUNCTION dbo.day(timestamp) RETURNS int LANGUAGE sql IMMUTABLE AS 'SELECT extract(day FROM $1)::int';
        CREATE OR REPLACE FUNCTION dbo.len(text) RETURNS int LANGUAGE sql IMMUTABLE AS 'SELECT length(rtrim($1))';
        CREATE OR REPLACE FUNCTION dbo.str(float8, int DEFAULT 10, int DEFAULT 0) RETURNS varchar LANGUAGE sql IMMUTABLE AS
          'SELECT CASE WHEN length(x) > $2 THEN repeat(''*'', $2) ELSE lpad(x, $2) END FROM (SELECT round($1::numeric, $3)::text AS x) s';
        CREATE OR REPLACE FUNCTION dbo.replicate(text, int) RETURNS text LANGUAGE sql IMMUTABLE AS 'SELECT repeat($1, $2)';
        CREATE OR REPLACE FUNCTION dbo.getdate() RETURNS timestamp LANGUAGE sql STABLE AS 'SELECT localtimestamp(3)';
        """;

    public static async Task InstallAsync(NpgsqlConnection pg)
    {
        await using (var cmd = new NpgsqlCommand(Sql, pg)) await cmd.ExecuteNonQueryAsync();
        await using (var cmd = new NpgsqlCommand("SELECT lower, spelled FROM standin.names", pg))
        await using (var rd = await cmd.ExecuteReaderAsync())
            while (await rd.ReadAsync()) TSql.Schema[rd.GetString(0)] = rd.GetString(1);
    }

    // Keeps the spellings a CREATE TABLE brought, so that SELECT * names its columns as the schema does.
    public static async Task SaveAsync(NpgsqlConnection pg, NpgsqlTransaction tx, Statement st)
    {
        foreach (var kv in st.Spellings)
        {
            await using var cmd = new NpgsqlCommand(
                "INSERT INTO standin.names VALUES (lower($1), $2) ON CONFLICT (lower) DO UPDATE SET spelled = EXCLUDED.spelled", pg, tx);
            cmd.Parameters.Add(new NpgsqlParameter { Value = kv.Key });
            cmd.Parameters.Add(new NpgsqlParameter { Value = kv.Value });
            await cmd.ExecuteNonQueryAsync();
        }
    }
}
