// Stand-in for Microsoft SQL Server, which cannot be had here (not the real server): a small TDS 7.4
// listener on 127.0.0.1 for Mono's System.Data.SqlClient. Each client connection gets one PostgreSQL
// connection; each batch is rewritten from the T-SQL forms the project uses into PostgreSQL (TSql.cs)
// and run there through Npgsql. Settings: settings.json beside the program (Port, PostgreSQL).
// With --run FILE... it runs T-SQL script files (batches separated by GO lines) the same way and exits.
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Text.Json;
using System.Text.RegularExpressions;
using Npgsql;

namespace SqlServerStandIn;

static class Program
{
    public static string PgConnStr;

    static async Task Main(string[] args)
    {
        Encoding.RegisterProvider(CodePagesEncodingProvider.Instance);
        string file = Path.Combine(AppContext.BaseDirectory, "settings.json");
        var settings = JsonDocument.Parse(File.ReadAllText(file)).RootElement;
        int port = settings.GetProperty("Port").GetInt32();
        PgConnStr = settings.GetProperty("PostgreSQL").GetString();
        await using (var pg = new NpgsqlConnection(PgConnStr))
        {
            await pg.OpenAsync();
            await Compat.InstallAsync(pg);
            if (args.Length > 0 && args[0] == "--run")
            {
                foreach (var script in args.Skip(1))
                    foreach (var batch in Regex.Split(File.ReadAllText(script), @"^\s*GO\s*$", RegexOptions.Multiline | RegexOptions.IgnoreCase))
                        foreach (var st in TSql.Translate(batch, []))
                        {
                            await using (var cmd = new NpgsqlCommand(st.Sql, pg)) await cmd.ExecuteNonQueryAsync();
                            if (st.DefinesTable) await Compat.SaveAsync(pg, null, st);
                        }
                return;
            }
        }
        var listener = new TcpListener(IPAddress.Loopback, port);
        listener.Start();
        Console.WriteLine($"SQL Server stand-in listening on 127.0.0.1:{port}");
        while (true)
        {
            var client = await listener.AcceptTcpClientAsync();
            _ = Task.Run(async () =>
            {
                try { await new TdsSession(client).RunAsync(); }
                catch (Exception ex) when (ex is IOException or EndOfStreamException or SocketException) { }
                catch (Exception ex) { Console.Error.WriteLine(ex); }
                finally { client.Dispose(); }
            });
        }
    }
}
