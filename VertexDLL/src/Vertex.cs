/*
 * Parses a license-usage report text file into a DataSet holding one table of six string columns.
 * GetData reads every non-empty line and looks first for a section listing each feature with its
 * available-license count. It then reads a usage section, where feature header lines are followed
 * by one line per license in use, and cuts the user, host, IP and handle out of each of those
 * lines. GetDataTableForOutPut1 supplies the column layout and GetData fills the columns by
 * position, so the two must stay in step.
 */
using System;
using System.Data;
using System.Collections;
using System.Linq;
using System.Text;
using System.IO;

namespace VertexDLL
{
    public class Vertex
    {
        /// <summary>
        /// Returns a DataSet with one table: a row per parsed usage line plus a row for each listed
        /// feature that has none. A blank or whitespace-only path skips reading and yields an empty
        /// table.
        /// </summary>
        public DataSet GetData(string FilePath)
        {
            try
            {
                // Holds the raw non-empty lines, which the parser walks by a shared index so that
                // inner loops can consume lines the outer loop then skips.
                ArrayList lines = new ArrayList();
                DataTable outputTable = new DataTable();
                outputTable.TableName = "VertexOutPut";
                DataSet dataSet = new DataSet();
                string feature = string.Empty;
                string userName = string.Empty;
                string hostName = string.Empty;
                string line = string.Empty;
                string availableLicenses = string.Empty;
                // Maps each feature name to its available count as text, filled from the first
                // section. The usage section uses its keys to tell feature headers from usage
                // lines, and the final pass uses it to add rows for unused features.
                Hashtable availableLicensesByFeature = new Hashtable();
                string ipAddress = string.Empty;
                string licHandle = string.Empty;
                // Shared by the outer for loop and both inner loops, so advancing it inside them
                // consumes those lines.
                int index = 0;
                bool found;
                if (FilePath.Trim() != string.Empty)
                {
                    StreamReader reader = new StreamReader(FilePath, Encoding.Default);
                    string readLine = string.Empty;
                    // Empty lines are dropped here, so later blank checks only ever see
                    // whitespace-only lines.
                    while (readLine != null)
                    {
                        readLine = reader.ReadLine();
                        if ((readLine != null) && (readLine != string.Empty))
                        {
                            lines.Add(readLine);
                        }
                    }
                    reader.Close();
                }
                // Rows are later written into this table by column position, not by column name.
                outputTable = GetDataTableForOutPut1();
                if (lines.Count > 0)
                {
                    for (; index < lines.Count; index++)
                    {
                        try
                        {
                            line = lines[index].ToString();
                            // Consumes the following lines until a blank one or the usage header.
                            // Each line is split on single spaces and its first two fields are
                            // stored, so "FeatA 5" maps FeatA to "5". A repeated name makes
                            // Hashtable.Add throw, and running past the last line makes the
                            // ArrayList indexer throw ArgumentOutOfRangeException.
                            if (line.Trim().Equals("Total number of available licenses:"))
                            {
                                index++;
                                line = lines[index].ToString().Trim();
                                while (!(line.Trim().Equals(string.Empty) || line.Trim().Equals("Current license usage:")))
                                {
                                    string[] parts = line.Split(new char[] { ' ' });
                                    if (parts.Length != 0)
                                    {
                                        availableLicensesByFeature.Add(parts[0], parts[1]);
                                    }
                                    index++;
                                    line = lines[index].ToString().Trim();
                                }
                            }
                            // Reached right after the section above, whose loop stops with line
                            // holding the usage header, or when an outer iteration lands on that
                            // header directly.
                            if (!line.Trim().Equals(string.Empty) && line.Trim().Equals("Current license usage:"))
                            {
                                index++;
                                // When the usage header is the last line, nothing follows it, so
                                // every listed feature gets a row with empty usage columns.
                                if (index < lines.Count)
                                {
                                    // This loop runs to the end of the file, so the outer loop
                                    // ends right after it; the usage section is read as the last
                                    // section.
                                    for (; index < lines.Count; index++)
                                    {
                                        line = lines[index].ToString();
                                        line = line.Trim();
                                        // A line counts as a feature header when, after turning
                                        // ':' into a space and trimming, it matches a key from the
                                        // available-licenses section; "Feature1:" becomes
                                        // "Feature1". Every other non-empty line is taken as a
                                        // usage line for the most recent feature; one with fewer
                                        // than four fields, such as the header of an unlisted
                                        // feature, is skipped below.
                                        if (!line.Trim().Equals(string.Empty) && availableLicensesByFeature.Contains(line.Replace(':', ' ').Trim()))
                                        {
                                            feature = line.Replace(':', ' ').Trim();
                                            availableLicenses = (string)availableLicensesByFeature[feature];
                                        }
                                        else if (!line.Trim().Equals(string.Empty))
                                        {
                                            // Reset for each line so that an unrecognised field
                                            // stays empty instead of carrying the previous row's
                                            // value.
                                            userName = string.Empty;
                                            hostName = string.Empty;
                                            ipAddress = string.Empty;
                                            licHandle = string.Empty;
                                            // Collapses runs of tabs and spaces into single spaces
                                            // so fields can be split by position; testing for > 0
                                            // is enough because line is already trimmed.
                                            while ((line.LastIndexOf("  ") > 0) || (line.LastIndexOf("\t") > 0))
                                            {
                                                line = line.Replace("\t", " ");
                                                line = line.Replace("  ", " ");
                                            }
                                            string[] fields = line.Split(new char[] { ' ' });
                                            // Only lines with at least four fields go on;
                                            // fields[2] is read as the user and fields[3] as the
                                            // host part.
                                            if (fields.Length < 4)
                                                continue;
                                            if (fields.Length != 0)
                                            {
                                                if (fields[2].Trim().Equals("<userUnknown>,"))
                                                {
                                                    userName = "UserUnknown";
                                                }
                                                else if (fields[2].Trim().Contains('\\'))
                                                {
                                                    userName = fields[2].Substring(fields[2].IndexOf('\\') + 1, (fields[2].Length - fields[2].IndexOf('\\')) - 2);
                                                }
                                                string hostPart = fields[3].Trim();
                                                hostName = hostPart.Split(new char[] { '(' })[0].Split(new char[] { '.' })[0];
                                                ipAddress = hostPart.Split(new char[] { '(' })[1].Split(new char[] { ':' })[0];
                                                licHandle = hostPart.Split(new char[] { '(' })[1].Split(new char[] { ':' })[1].Split(new char[] { ')' })[0];
                                            }
                                            // feature and availableLicenses come from the most
                                            // recent header line, so usage lines that appear
                                            // before any header get empty strings.
                                            DataRow row = outputTable.NewRow();
                                            row[0] = feature;
                                            row[1] = availableLicenses;
                                            row[2] = userName;
                                            row[3] = hostName;
                                            row[4] = ipAddress;
                                            row[5] = licHandle;
                                            outputTable.Rows.Add(row);
                                        }
                                    }
                                }
                                else
                                {
                                    foreach (DictionaryEntry entry in availableLicensesByFeature)
                                    {
                                        DataRow unusedFeatureRow = outputTable.NewRow();
                                        unusedFeatureRow[0] = entry.Key;
                                        unusedFeatureRow[1] = entry.Value;
                                        unusedFeatureRow[2] = string.Empty;
                                        unusedFeatureRow[3] = string.Empty;
                                        unusedFeatureRow[4] = string.Empty;
                                        unusedFeatureRow[5] = string.Empty;
                                        outputTable.Rows.Add(unusedFeatureRow);
                                    }
                                }
                            }
                        }
                        catch (Exception ex)
                        {
                            throw ex;
                        }
                    }
                }
                // Adds a row with empty usage columns for each listed feature that has no row yet,
                // matching on the Feature column. Features already given rows by the branch above
                // are found here and are not repeated. Hashtable enumeration order is not defined,
                // so these rows come in no set order.
                foreach (DictionaryEntry entry in availableLicensesByFeature)
                {
                    found = false;
                    for (int i = 0; i < outputTable.Rows.Count; i++)
                    {
                        if (outputTable.Rows[i][0].ToString() == entry.Key.ToString())
                        {
                            found = true;
                            break;
                        }
                    }
                    if (!found)
                    {
                        DataRow unusedFeatureRow = outputTable.NewRow();
                        unusedFeatureRow[0] = entry.Key;
                        unusedFeatureRow[1] = entry.Value;
                        unusedFeatureRow[2] = string.Empty;
                        unusedFeatureRow[3] = string.Empty;
                        unusedFeatureRow[4] = string.Empty;
                        unusedFeatureRow[5] = string.Empty;
                        outputTable.Rows.Add(unusedFeatureRow);
                    }
                }
                if (outputTable != null)
                {
                    dataSet.Tables.Add(outputTable);
                }
                return dataSet;
            }
            catch (ArgumentOutOfRangeException ex)
            {
                throw ex;
            }
            catch (IOException ex)
            {
                throw ex;
            }
            catch (Exception ex)
            {
                throw ex;
            }
        }

        /// <summary>
        /// Builds the empty result table with six string columns in the order Feature,
        /// NumberOfAvailableLic, UserName, HostName, IPv4, LicHandle. GetData writes each row by
        /// index 0 to 5, so reordering the columns here would shift every value.
        /// </summary>
        private DataTable GetDataTableForOutPut1()
        {
            DataTable table = new DataTable();
            DataColumn featureColumn = new DataColumn("Feature");
            featureColumn.DataType = Type.GetType("System.String");
            table.Columns.Add(featureColumn);
            DataColumn availableLicColumn = new DataColumn("NumberOfAvailableLic");
            availableLicColumn.DataType = Type.GetType("System.String");
            table.Columns.Add(availableLicColumn);
            DataColumn userNameColumn = new DataColumn("UserName");
            userNameColumn.DataType = Type.GetType("System.String");
            table.Columns.Add(userNameColumn);
            DataColumn hostNameColumn = new DataColumn("HostName");
            hostNameColumn.DataType = Type.GetType("System.String");
            table.Columns.Add(hostNameColumn);
            DataColumn ipv4Column = new DataColumn("IPv4");
            ipv4Column.DataType = Type.GetType("System.String");
            table.Columns.Add(ipv4Column);
            DataColumn licHandleColumn = new DataColumn("LicHandle");
            licHandleColumn.DataType = Type.GetType("System.String");
            table.Columns.Add(licHandleColumn);
            return table;
        }

    }
}
