/*
 * Parses a text log file into a DataSet of session rows, pairing each opening event with the first
 * later closing event that has the same host and key fields. ReadData loads every line into memory
 * and can resume from a line index the caller supplies. It splits lines on spaces until a banner
 * line appears, and on commas from then on. Each opening event, merged with its closing event when
 * one is found, becomes one row of the first table, and an opening event with no close also goes
 * to a current-users table. A third table records the line count and the last line so that the
 * next call can resume after them, and the three private builders only define the empty table
 * schemas that ReadData fills.
 */
using System;
using System.Data;
using System.Collections;
using System.IO;
using System.Globalization;

namespace SLM
{
    public class ClsSLM
    {
        /// <summary>
        /// With CompleteLog true every line is parsed; otherwise parsing starts at index LastrowID.
        /// A LastrowID at or past the line count, or a blank FilePath, gives a DataSet with no
        /// tables. For example, a first call on a 120-line file returns LastRowId 120. A later call
        /// passing 120 on the file, now grown to 150 lines, parses indexes 120 to 149, while the
        /// same call on the unchanged file returns no tables.
        /// </summary>
        public DataSet ReadData(string FilePath, bool CompleteLog, long LastrowID, string LastRowString)
        {
            try
            {
                // Holds the whole file, one string per line, so that the pairing search below can
                // look ahead of the current line.
                ArrayList TxtList = new ArrayList();
                // Indexes of lines already used as the closing event of an earlier opening line;
                // each entry suppresses that line's own row once and is then removed.
                ArrayList pairedLineIndexes = new ArrayList();
                DataTable Output1DataTable = null;
                DataTable Output3DataTable = null;
                DataTable OutputDataTable4CurrentUsers = null;
                int lineIndex = 0;
                string line = "";
                string date_out = "";
                string date_in = "";
                string username = "";
                string hostname = "";
                string sessionKey = "";
                string OpType = "";
                // This flag never resets inside a call. Once the banner line is seen, every later
                // line is split on commas instead of spaces; an incremental call also looks for the
                // banner in the lines before its resume index.
                bool IsVersion3Format = false;
                // Dates are assembled as text and parsed with en-US rules, so English month
                // abbreviations parse whatever the machine culture is.
                CultureInfo provider = new CultureInfo("en-US");
                if (FilePath.Trim() != "")
                {
                    StreamReader reader = new StreamReader(FilePath);
                    string fileLine = "";
                    // Reads until ReadLine returns null, so the list holds every line, including
                    // blank and comment lines, and the indexes match file line positions.
                    while (fileLine != null)
                    {
                        fileLine = reader.ReadLine();
                        if (fileLine != null)
                        {
                            TxtList.Add(fileLine);
                        }
                    }
                    reader.Close();
                    lineIndex = 0;
                    bool readRows = true;
                    if (!CompleteLog)
                    {
                        if (LastrowID < TxtList.Count)
                        {
                            // LastrowID is below Count here, so the conversion to int cannot
                            // overflow.
                            lineIndex = Convert.ToInt32(LastrowID);
                            // A banner before the resume index still sets the comma format.
                            for (int k = 0; k < lineIndex; k++)
                            {
                                IsVersion3Format = IsVersion3Format || TxtList[k].ToString().Contains("Sentinel Protection Server");
                            }
                        }
                        else
                        {
                            // Nothing lies past the saved position, so no tables are built and the
                            // caller gets an empty DataSet rather than empty tables.
                            readRows = false;
                        }
                    }
                    if (readRows)
                    {
                        Output1DataTable = GetDataTableForOutPut1();
                        Output3DataTable = GetDataTableForOutPut3();
                        OutputDataTable4CurrentUsers = GetDataTableForOutPut4();
                        Output1DataTable.TableName = "OutPut1";
                        Output3DataTable.TableName = "OutPut3";
                        OutputDataTable4CurrentUsers.TableName = "OutPut4";
                        if (TxtList.Count > 0)
                        {
                            while (lineIndex < TxtList.Count)
                            {
                                // Reset per line so that values from the previous line cannot
                                // satisfy the row test further down.
                                line = "";
                                date_out = "";
                                date_in = "";
                                username = "";
                                hostname = "";
                                sessionKey = "";
                                OpType = "";
                                line = TxtList[lineIndex].ToString();
                                // Checked before the length and comment filters, so a banner on
                                // any line, short or commented, switches the format for that line
                                // and all later ones.
                                if (line.Contains("Sentinel Protection Server"))
                                {
                                    IsVersion3Format = true;
                                }
                                // Lines of two characters or fewer and lines starting with '#' are
                                // skipped, but they still count as indexes.
                                if (line.Length > 2 && line.Substring(0, 1) != "#")
                                {
                                    line = line.Trim(' ');
                                    // Repeats because one pass of Replace halves runs of spaces:
                                    // four spaces become two on the first pass and one on the
                                    // second, so single-space splits line up with field positions.
                                    while (line.LastIndexOf("  ") > 0 || line.LastIndexOf("\t") > 0)
                                    {
                                        line = line.Replace("\t", " ");
                                        line = line.Replace("  ", " ");
                                    }
                                    // Only lines holding a month abbreviation as a separate word
                                    // are treated as events.
                                    if (line.Contains(" Jan ") || line.Contains(" Feb ") || line.Contains(" Mar ") || line.Contains(" Apr ") || line.Contains(" May ") || line.Contains(" Jun ") || line.Contains(" Jul ") || line.Contains(" Aug ") || line.Contains(" Sep ") || line.Contains(" Oct ") || line.Contains(" Nov ") || line.Contains(" Dec "))
                                    {
                                        string[] fields;
                                        if (IsVersion3Format)
                                        {
                                            fields = line.Split(',');
                                        }
                                        else
                                        {
                                            fields = line.Split(' ');
                                        }
                                        OpType = "";
                                        string direction = "";
                                        // A line with fewer fields than an event, such as a header
                                        // or status message, yields no row.
                                        if (fields.Length > (IsVersion3Format ? 7 : 15))
                                        {
                                            if (IsVersion3Format)
                                            {
                                                // In the comma format field 1 holds the event code,
                                                // field 3 the date text, field 4 the host, field 6
                                                // the key and field 7 the user.
                                                OpType = fields[1].Trim();
                                            }
                                            else
                                            {
                                                // In the space format field 11 holds the event code,
                                                // fields 4 to 7 the date parts, fields 9 and 10 the
                                                // host, field 14 the user and field 15 the key.
                                                OpType = fields[11];
                                            }
                                            if (IsVersion3Format)
                                            {
                                                // For example, trimmed date text "Mon Jan 05
                                                // 10:20:30 2015" splits into five parts and becomes
                                                // "2015-Jan-05 10:20:30". Text with fewer than five
                                                // parts throws, which ends the whole call.
                                                string[] dateParts = fields[3].Trim().Split(' ');
                                                // In the comma format code 1 opens and code 2
                                                // closes; any other code leaves the direction empty,
                                                // so host, user and key stay empty and no row is
                                                // made.
                                                if (OpType == "1")
                                                {
                                                    date_in = dateParts[4] + "-" + dateParts[1] + "-" + dateParts[2] + " " + dateParts[3];
                                                    direction = "in";
                                                }
                                                else if (OpType == "2")
                                                {
                                                    date_out = dateParts[4] + "-" + dateParts[1] + "-" + dateParts[2] + " " + dateParts[3];
                                                    direction = "out";
                                                }
                                            }
                                            else if (OpType == "0" || OpType == "8" || OpType == "14" || OpType == "15")
                                            {
                                                // For example, fields 4 to 7 of "Jan", "05",
                                                // "10:20:30", "2015" give "2015-Jan-05 10:20:30".
                                                date_in = fields[7] + "-" + fields[4] + "-" + fields[5] + " " + fields[6];
                                                direction = "in";
                                            }
                                            else if (OpType == "2" || OpType == "9" || OpType == "10" || OpType == "11" || OpType == "12" || OpType == "13" || OpType == "16")
                                            {
                                                date_out = fields[7] + "-" + fields[4] + "-" + fields[5] + " " + fields[6];
                                                direction = "out";
                                            }
                                            if (IsVersion3Format && direction != "")
                                            {
                                                hostname = fields[4];
                                                username = fields[7];
                                                sessionKey = fields[6];
                                            }
                                            if (!IsVersion3Format)
                                            {
                                                // Unlike the comma format, these three values are
                                                // taken for every event code, so a line with an
                                                // unlisted code still yields a row with both times
                                                // empty.
                                                hostname = fields[9] + " " + fields[10];
                                                username = fields[14];
                                                sessionKey = fields[15];
                                            }
                                        }
                                        // Only opening events search, from the next line to the
                                        // end of the loaded lines, so the cost grows with the
                                        // number of lines after each opener.
                                        int searchIndex = lineIndex + 1;
                                        if (direction == "in")
                                        {
                                            while (searchIndex < TxtList.Count)
                                            {
                                                string laterLine = TxtList[searchIndex].ToString();
                                                laterLine = laterLine.Trim(' ');
                                                // Same normalization as the outer loop, so the split
                                                // positions match those of the opening line.
                                                while (laterLine.LastIndexOf("  ") > 0 || laterLine.LastIndexOf("\t") > 0)
                                                {
                                                    laterLine = laterLine.Replace("\t", " ");
                                                    laterLine = laterLine.Replace("  ", " ");
                                                }
                                                // This substring test only narrows the search; the host
                                                // and key fields are compared exactly below. The month
                                                // test here has no surrounding spaces, unlike the outer
                                                // filter.
                                                if (laterLine.Contains(hostname) && laterLine.Contains(sessionKey) && (laterLine.Contains("Jan") || laterLine.Contains("Feb") || laterLine.Contains("Mar") || laterLine.Contains("Apr") || laterLine.Contains("May") || laterLine.Contains("Jun") || laterLine.Contains("Jul") || laterLine.Contains("Aug") || laterLine.Contains("Sep") || laterLine.Contains("Oct") || laterLine.Contains("Nov") || laterLine.Contains("Dec")))
                                                {
                                                    string[] laterFields;
                                                    if (IsVersion3Format)
                                                    {
                                                        laterFields = laterLine.Split(',');
                                                    }
                                                    else
                                                    {
                                                        laterFields = laterLine.Split(' ');
                                                    }
                                                    // Lines too short to carry every field are passed
                                                    // over, which keeps the field indexes below in
                                                    // range.
                                                    if (laterFields.Length > (IsVersion3Format ? 7 : 15))
                                                    {
                                                        string laterOpType = "";
                                                        // Only a line whose host and key fields equal this
                                                        // session's own can close it.
                                                        if (IsVersion3Format)
                                                        {
                                                            laterOpType = laterFields[4] == hostname && laterFields[6] == sessionKey ? laterFields[1].Trim() : "";
                                                        }
                                                        else
                                                        {
                                                            laterOpType = laterFields[9] + " " + laterFields[10] == hostname && laterFields[15] == sessionKey ? laterFields[11] : "";
                                                        }
                                                        // In the old format any opening code may be closed
                                                        // by any closing code, and the 8-then-9 case already
                                                        // falls inside that rule. In the comma format an
                                                        // opener with code 1 is closed by the next matching
                                                        // line with code 2 or with another code 1.
                                                        if ((!IsVersion3Format && ((OpType == "0" || OpType == "8" || OpType == "14" || OpType == "15") && (laterOpType == "2" || laterOpType == "9" || laterOpType == "10" || laterOpType == "11" || laterOpType == "12" || laterOpType == "13" || laterOpType == "16") || (OpType == "8" && laterOpType == "9"))) || (IsVersion3Format && (OpType == "1" && (laterOpType == "2" || laterOpType == "1"))))
                                                        {
                                                            if (IsVersion3Format)
                                                            {
                                                                string[] laterDateParts = laterFields[3].Trim().Split(' ');
                                                                // The closing line's user replaces the opener's, and
                                                                // the closing line's date becomes date_out; host and
                                                                // key stay as matched.
                                                                username = laterFields[7];
                                                                date_out = laterDateParts[4] + "-" + laterDateParts[1] + "-" + laterDateParts[2] + " " + laterDateParts[3];
                                                            }
                                                            else
                                                            {
                                                                username = laterFields[14];
                                                                date_out = laterFields[7] + "-" + laterFields[4] + "-" + laterFields[5] + " " + laterFields[6];
                                                            }
                                                            // Recording the index stops the closing line from
                                                            // adding its own row when the outer loop reaches it;
                                                            // the break keeps only the first match.
                                                            pairedLineIndexes.Add(searchIndex);
                                                            break;
                                                        }
                                                    }
                                                }
                                                searchIndex++;
                                            }
                                        }
                                    }
                                }
                                // A row needs all three values, which excludes non-event lines and
                                // comma-format lines with unlisted codes.
                                if (hostname != "" && username != "" && sessionKey != "")
                                {
                                    DataRow dataRow = Output1DataTable.NewRow();
                                    // Values go in by position, not by column name: column 0
                                    // (Feature) gets the host, column 2 (HostName) gets the key,
                                    // column 3 (Data_Out) gets date_in and column 4 (Data_In) gets
                                    // date_out.
                                    dataRow[0] = hostname;
                                    dataRow[1] = username;
                                    dataRow[2] = sessionKey;
                                    // A date that fails to parse leaves its column DBNull instead
                                    // of dropping the line.
                                    try
                                    {
                                        if (date_in.Trim() != "")
                                        {
                                            dataRow[3] = Convert.ToDateTime(date_in, provider);
                                        }
                                    }
                                    catch
                                    {
                                    }
                                    try
                                    {
                                        if (date_out.Trim() != "")
                                        {
                                            dataRow[4] = Convert.ToDateTime(date_out, provider);
                                        }
                                    }
                                    catch
                                    {
                                    }
                                    // Checked only after the row is built: a line that served as
                                    // an earlier opener's closing event is dropped, and its index
                                    // is removed so the list stays short.
                                    int pairedIndex = 0;
                                    bool alreadyPaired = false;
                                    while (pairedIndex < pairedLineIndexes.Count)
                                    {
                                        if (lineIndex == Convert.ToInt32(pairedLineIndexes[pairedIndex]))
                                        {
                                            alreadyPaired = true;
                                            pairedLineIndexes.RemoveAt(pairedIndex);
                                            break;
                                        }
                                        pairedIndex++;
                                    }
                                    if (!alreadyPaired)
                                    {
                                        Output1DataTable.Rows.Add(dataRow);
                                        // A checkout with no check-in found later in the loaded
                                        // lines is reported as a current user, with the checkout
                                        // time parsed above (DBNull if it failed to parse).
                                        if (date_in.Trim() != "" && date_out.Trim().Equals(""))
                                        {
                                            // The current-users row repeats host, user and key and
                                            // copies the opening time into column 3.
                                            DataRow currentUserRow = OutputDataTable4CurrentUsers.NewRow();
                                            currentUserRow[0] = hostname;
                                            currentUserRow[1] = username;
                                            currentUserRow[2] = sessionKey;
                                            currentUserRow[3] = dataRow[3];
                                            OutputDataTable4CurrentUsers.Rows.Add(currentUserRow);
                                        }
                                    }
                                }
                                lineIndex++;
                            }
                            // The Changed column receives CompleteLog, LastRowId the total line
                            // count (the index the next incremental call should pass) and
                            // LastRowString the file's last line. This sits inside the Count > 0
                            // block, so an empty file yields an OutPut3 table with no rows.
                            DataRow positionRow = Output3DataTable.NewRow();
                            positionRow[0] = CompleteLog;
                            positionRow[1] = Convert.ToInt64(TxtList.Count);
                            positionRow[2] = TxtList[TxtList.Count - 1].ToString();
                            Output3DataTable.Rows.Add(positionRow);
                        }
                    }
                }
                // Tables are added in the order OutPut1, OutPut3, OutPut4, and only when they were
                // created.
                DataSet dataSet = new DataSet();
                if (Output1DataTable != null)
                {
                    dataSet.Tables.Add(Output1DataTable);
                }
                if (Output3DataTable != null)
                {
                    dataSet.Tables.Add(Output3DataTable);
                }
                if (OutputDataTable4CurrentUsers != null)
                {
                    dataSet.Tables.Add(OutputDataTable4CurrentUsers);
                }
                return dataSet;
            }
            catch (ArgumentOutOfRangeException argEx)
            {
                // Any exception, such as one from a short date or an unreadable file, ends the
                // call and reaches the caller; no partial DataSet is returned.
                throw argEx;
            }
            catch (IOException ioEx)
            {
                throw ioEx;
            }
            catch (Exception ex)
            {
                throw ex;
            }
        }

        /// <summary>
        /// Schema of OutPut1, with three string columns followed by two DateTime columns; ReadData
        /// fills them by position, not by name.
        /// </summary>
        private DataTable GetDataTableForOutPut1()
        {
            DataTable dataTable = new DataTable();
            DataColumn featureColumn = new DataColumn("Feature");
            featureColumn.DataType = Type.GetType("System.String");
            dataTable.Columns.Add(featureColumn);
            DataColumn userNameColumn = new DataColumn("UserName");
            userNameColumn.DataType = Type.GetType("System.String");
            dataTable.Columns.Add(userNameColumn);
            DataColumn hostNameColumn = new DataColumn("HostName");
            hostNameColumn.DataType = Type.GetType("System.String");
            dataTable.Columns.Add(hostNameColumn);
            DataColumn dataOutColumn = new DataColumn("Data_Out");
            dataOutColumn.DataType = Type.GetType("System.DateTime");
            dataTable.Columns.Add(dataOutColumn);
            DataColumn dataInColumn = new DataColumn("Data_In");
            dataInColumn.DataType = Type.GetType("System.DateTime");
            dataTable.Columns.Add(dataInColumn);
            return dataTable;
        }
        /// <summary>
        /// Schema of OutPut3, which holds the single resume-position row.
        /// </summary>
        private DataTable GetDataTableForOutPut3()
        {
            DataTable dataTable = new DataTable();
            DataColumn changedColumn = new DataColumn("Changed");
            changedColumn.DataType = Type.GetType("System.Boolean");
            dataTable.Columns.Add(changedColumn);
            DataColumn lastRowIdColumn = new DataColumn("LastRowId");
            lastRowIdColumn.DataType = Type.GetType("System.Int64");
            dataTable.Columns.Add(lastRowIdColumn);
            DataColumn lastRowStringColumn = new DataColumn("LastRowString");
            lastRowStringColumn.DataType = Type.GetType("System.String");
            dataTable.Columns.Add(lastRowStringColumn);
            return dataTable;
        }
        /// <summary>
        /// Schema of OutPut4, with the same first four columns as OutPut1 and no Data_In column.
        /// </summary>
        private DataTable GetDataTableForOutPut4()
        {
            DataTable dataTable = new DataTable();
            DataColumn featureColumn = new DataColumn("Feature");
            featureColumn.DataType = Type.GetType("System.String");
            dataTable.Columns.Add(featureColumn);
            DataColumn userNameColumn = new DataColumn("UserName");
            userNameColumn.DataType = Type.GetType("System.String");
            dataTable.Columns.Add(userNameColumn);
            DataColumn hostNameColumn = new DataColumn("HostName");
            hostNameColumn.DataType = Type.GetType("System.String");
            dataTable.Columns.Add(hostNameColumn);
            DataColumn dataOutColumn = new DataColumn("Data_Out");
            dataOutColumn.DataType = Type.GetType("System.DateTime");
            dataTable.Columns.Add(dataOutColumn);
            return dataTable;
        }

    }
}
