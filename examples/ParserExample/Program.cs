/*
 * A command-line tool that picks one of the four log parsers by its first argument and runs it
 * over each file named after it. For each returned table it prints the name, row count, column
 * names and rows.
 */
using System;
using System.Data;
using System.Globalization;
using System.Linq;

namespace ParserExample
{
    // Usage: ParserExample <slm|licman|lmx|vertex> <file> [<file> ...]
    // Parses each file with the chosen library and prints every table that comes back.
    internal static class Program
    {
        private static int Main(string[] args)
        {
            if (args.Length < 2)
            {
                Console.Error.WriteLine("usage: ParserExample <slm|licman|lmx|vertex> <file> [<file> ...]");
                // Exit code 2 marks a usage error here and for an unknown parser name, and 0
                // follows a full run.
                return 2;
            }
            Func<string, DataSet> parse;
            // Parser names are matched in any letter case.
            switch (args[0].ToLowerInvariant())
            {
                // Like the SLM tests' true, 0 arguments, this asks for a full read from the first
                // line.
                case "slm": parse = path => new SLM.ClsSLM().ReadData(path, true, 0, ""); break;
                case "licman": parse = path => new LicmanDLL.Licman().GetData(path, true, 0, ""); break;
                case "lmx": parse = path => new LM_X_DLL.ClsLM_X().GetData(path); break;
                case "vertex": parse = path => new VertexDLL.Vertex().GetData(path); break;
                default:
                    Console.Error.WriteLine("unknown parser '" + args[0] + "': use slm, licman, lmx or vertex");
                    return 2;
            }
            foreach (string path in args.Skip(1))
            {
                Console.WriteLine("# " + path);
                foreach (DataTable table in parse(path).Tables)
                {
                    Console.WriteLine("== " + table.TableName + " (" + table.Rows.Count + " rows)");
                    Console.WriteLine(string.Join(" | ", table.Columns.Cast<DataColumn>().Select(c => c.ColumnName)));
                    foreach (DataRow row in table.Rows)
                        Console.WriteLine(string.Join(" | ", row.ItemArray.Select(v => Convert.ToString(v, CultureInfo.InvariantCulture))));
                }
            }
            return 0;
        }
    }
}
