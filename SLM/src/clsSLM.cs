using System;
using System.Data;
using System.Collections;
using System.IO;
using System.Globalization;

namespace SLM
{
    /// <summary>
    /// Parses a license server log into three tables: OutPut1 holds one row per usage session,
    /// OutPut3 holds one row with the resume position, and OutPut4 holds sessions that have a
    /// checkout time but no matching check-in.
    /// </summary>
    public class ClsSLM
    {
        /// <summary>
        /// When CompleteLog is false, parsing starts at index LastrowID of the file's lines. If
        /// LastrowID is not below the line count, no tables are built and an empty DataSet is
        /// returned. LastRowString is not read by this method.
        /// </summary>
        public DataSet ReadData(string FilePath, bool CompleteLog, long LastrowID, string LastRowString)
        {
            try
            {
                ArrayList TxtList = new ArrayList();
                ArrayList ListIdList = new ArrayList();
                DataTable Output1DataTable = null;
                DataTable Output3DataTable = null;
                DataTable OutputDataTable4CurrentUsers = null;
                int count = 0;
                string line = "";
                string Colum8 = "";
                string date_in = "";
                string username = "";
                string hostname = "";
                string sessionKey = "";
                string OpType = "";
                // This flag never resets inside a call. Once the banner line is seen, every later
                // line is split on commas instead of spaces; an incremental call also looks for the
                // banner in the lines before its resume index.
                bool IsVersion3Format = false;
                CultureInfo provider = new CultureInfo("en-US");
                if (FilePath.Trim() != "")
                {
                    // The whole file is loaded into memory first, because matching a checkout to
                    // its check-in looks ahead at later lines by index.
                    StreamReader reader = new StreamReader(FilePath);
                    string line2 = "";
                    while (line2 != null)
                    {
                        line2 = reader.ReadLine();
                        if (line2 != null)
                        {
                            TxtList.Add(line2);
                        }
                    }
                    reader.Close();
                    count = 0;
                    bool readRows = true;
                    if (!CompleteLog)
                    {
                        // A LastrowID equal to the line count means nothing new has been written
                        // since the last call. For example, LastrowID 120 with 120 lines skips all
                        // work.
                        if (LastrowID < TxtList.Count)
                        {
                            count = Convert.ToInt32(LastrowID);
                            // A banner before the resume index still sets the comma format.
                            for (int k = 0; k < count; k++)
                            {
                                IsVersion3Format = IsVersion3Format || TxtList[k].ToString().Contains("Sentinel Protection Server");
                            }
                        }
                        else
                        {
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
                            while (count < TxtList.Count)
                            {
                                // The per-line fields are cleared here because a line that fails
                                // the date test would otherwise reuse the previous line's
                                // hostname, user and key and emit a duplicate row.
                                line = "";
                                Colum8 = "";
                                date_in = "";
                                username = "";
                                hostname = "";
                                sessionKey = "";
                                OpType = "";
                                line = TxtList[count].ToString();
                                if (line.Contains("Sentinel Protection Server"))
                                {
                                    IsVersion3Format = true;
                                }
                                // Comment lines and lines of two characters or fewer are skipped.
                                // They still count toward the stored line count.
                                if (line.Length > 2 && line.Substring(0, 1) != "#")
                                {
                                    line = line.Trim(new char[]
                                    {
                                        ' '
                                    });
                                    // Tabs and runs of spaces are collapsed so that splitting on
                                    // single spaces gives fixed field positions. The loop stops
                                    // once no double space or tab remains after the first
                                    // character.
                                    while (line.LastIndexOf("  ") > 0 || line.LastIndexOf("\t") > 0)
                                    {
                                        line = line.Replace("\t", " ");
                                        line = line.Replace("  ", " ");
                                    }
                                    // Only lines carrying a month name with spaces around it are
                                    // treated as events. Headers and other text fall through
                                    // without producing rows.
                                    if (line.Contains(" Jan ") || line.Contains(" Feb ") || line.Contains(" Mar ") || line.Contains(" Apr ") || line.Contains(" May ") || line.Contains(" Jun ") || line.Contains(" Jul ") || line.Contains(" Aug ") || line.Contains(" Sep ") || line.Contains(" Oct ") || line.Contains(" Nov ") || line.Contains(" Dec "))
                                    {
                                        string[] array;
                                        if (IsVersion3Format)
                                        {
                                            array = line.Split(new char[]
                                            {
                                                ','
                                            });
                                        }
                                        else
                                        {
                                            array = line.Split(new char[]
                                            {
                                                ' '
                                            });
                                        }
                                        OpType = "";
                                        string text = "";
                                        // A line with fewer fields than an event, such as a header
                                        // or status message, yields no row.
                                        if (array.Length > (IsVersion3Format ? 7 : 15))
                                        {
                                            if (IsVersion3Format)
                                            {
                                                // In the comma format, field 1 holds the operation
                                                // code. Code 1 starts a session and code 2 ends one.
                                                OpType = array[1].Trim();
                                            }
                                            else
                                            {
                                                // In the space format, field 11 holds the operation
                                                // code. Codes 0, 8, 14 and 15 open a session, and
                                                // codes 2, 9 to 13 and 16 close one.
                                                OpType = array[11];
                                            }
                                            if (IsVersion3Format)
                                            {
                                                // Field 3 is a date with a weekday first. Parts 4,
                                                // 1, 2 and 3 are rearranged into year-month-day
                                                // time. For example, "Mon Mar 4 10:15:00 2013"
                                                // becomes "2013-Mar-4 10:15:00", which the en-US
                                                // parse accepts.
                                                string[] array2 = array[3].Trim().Split(new char[]
                                                {
                                                    ' '
                                                });
                                                if (OpType == "1")
                                                {
                                                    date_in = string.Concat(new string[]
                                                    {
                                                        array2[4],
                                                        "-",
                                                        array2[1],
                                                        "-",
                                                        array2[2],
                                                        " ",
                                                        array2[3]
                                                    });
                                                    text = "in";
                                                }
                                                else if (OpType == "2")
                                                {
                                                    Colum8 = string.Concat(new string[]
                                                    {
                                                        array2[4],
                                                        "-",
                                                        array2[1],
                                                        "-",
                                                        array2[2],
                                                        " ",
                                                        array2[3]
                                                    });
                                                    text = "out";
                                                }
                                            }
                                            else if (OpType == "0" || OpType == "8" || OpType == "14" || OpType == "15")
                                            {
                                                date_in = string.Concat(new string[]
                                                {
                                                    array[7],
                                                    "-",
                                                    array[4],
                                                    "-",
                                                    array[5],
                                                    " ",
                                                    array[6]
                                                });
                                                text = "in";
                                            }
                                            else if (OpType == "2" || OpType == "9" || OpType == "10" || OpType == "11" || OpType == "12" || OpType == "13" || OpType == "16")
                                            {
                                                Colum8 = string.Concat(new string[]
                                                {
                                                    array[7],
                                                    "-",
                                                    array[4],
                                                    "-",
                                                    array[5],
                                                    " ",
                                                    array[6]
                                                });
                                                text = "out";
                                            }
                                            // In the comma format, identity fields are taken only
                                            // for recognized operations. Other comma lines
                                            // therefore leave the fields empty and add no row.
                                            if (IsVersion3Format && text != "")
                                            {
                                                hostname = array[4];
                                                username = array[7];
                                                sessionKey = array[6];
                                            }
                                            if (!IsVersion3Format)
                                            {
                                                // The space format takes identity fields for every
                                                // dated line, even when the operation code is
                                                // unrecognized. Such a line yields a row with no
                                                // times.
                                                hostname = array[9] + " " + array[10];
                                                username = array[14];
                                                sessionKey = array[15];
                                            }
                                        }
                                        // This scan searches forward from the next line for the
                                        // first closing event with the same host and key. Each
                                        // checkout therefore costs up to the rest of the file, so
                                        // a large log is quadratic.
                                        int num = count + 1;
                                        if (text == "in")
                                        {
                                            while (num < TxtList.Count)
                                            {
                                                string text2 = TxtList[num].ToString();
                                                text2 = text2.Trim(new char[]
                                                {
                                                    ' '
                                                });
                                                while (text2.LastIndexOf("  ") > 0 || text2.LastIndexOf("\t") > 0)
                                                {
                                                    text2 = text2.Replace("\t", " ");
                                                    text2 = text2.Replace("  ", " ");
                                                }
                                                // This substring test only narrows the search; the host
                                                // and key fields are compared exactly below. The month
                                                // test here has no surrounding spaces, unlike the outer
                                                // filter.
                                                if (text2.Contains(hostname) && text2.Contains(sessionKey) && (text2.Contains("Jan") || text2.Contains("Feb") || text2.Contains("Mar") || text2.Contains("Apr") || text2.Contains("May") || text2.Contains("Jun") || text2.Contains("Jul") || text2.Contains("Aug") || text2.Contains("Sep") || text2.Contains("Oct") || text2.Contains("Nov") || text2.Contains("Dec")))
                                                {
                                                    string[] array3;
                                                    if (IsVersion3Format)
                                                    {
                                                        array3 = text2.Split(new char[]
                                                        {
                                                            ','
                                                        });
                                                    }
                                                    else
                                                    {
                                                        array3 = text2.Split(new char[]
                                                        {
                                                            ' '
                                                        });
                                                    }
                                                    if (array3.Length > (IsVersion3Format ? 7 : 15))
                                                    {
                                                        string text3 = "";
                                                        // Only a line whose host and key fields equal this
                                                        // session's own can close it.
                                                        if (IsVersion3Format)
                                                        {
                                                            text3 = array3[4] == hostname && array3[6] == sessionKey ? array3[1].Trim() : "";
                                                        }
                                                        else
                                                        {
                                                            text3 = array3[9] + " " + array3[10] == hostname && array3[15] == sessionKey ? array3[11] : "";
                                                        }
                                                        // The pairing rules depend on the format. In the
                                                        // space format, an opening code must be followed by
                                                        // a closing code, and code 8 paired with 9 is
                                                        // already covered by that list. In the comma format,
                                                        // an opening code of 1 is closed by either 2 or 1,
                                                        // so a second checkout from the same host and key
                                                        // ends the first session.
                                                        if ((!IsVersion3Format && ((OpType == "0" || OpType == "8" || OpType == "14" || OpType == "15") && (text3 == "2" || text3 == "9" || text3 == "10" || text3 == "11" || text3 == "12" || text3 == "13" || text3 == "16") || (OpType == "8" && text3 == "9"))) || (IsVersion3Format && (OpType == "1" && (text3 == "2" || text3 == "1"))))
                                                        {
                                                            if (IsVersion3Format)
                                                            {
                                                                string[] array4 = array3[3].Trim().Split(new char[]
                                                                {
                                                                    ' '
                                                                });
                                                                // The user name is taken from the check-in line, so
                                                                // the session row carries whatever user that line
                                                                // names.
                                                                username = array3[7];
                                                                Colum8 = string.Concat(new string[]
                                                                {
                                                                    array4[4],
                                                                    "-",
                                                                    array4[1],
                                                                    "-",
                                                                    array4[2],
                                                                    " ",
                                                                    array4[3]
                                                                });
                                                            }
                                                            else
                                                            {
                                                                username = array3[14];
                                                                Colum8 = string.Concat(new string[]
                                                                {
                                                                    array3[7],
                                                                    "-",
                                                                    array3[4],
                                                                    "-",
                                                                    array3[5],
                                                                    " ",
                                                                    array3[6]
                                                                });
                                                            }
                                                            // The matched line's index is recorded so that, when
                                                            // the main loop reaches that line, it is not emitted
                                                            // again as a separate check-in-only row.
                                                            ListIdList.Add(num);
                                                            break;
                                                        }
                                                    }
                                                }
                                                num++;
                                            }
                                        }
                                    }
                                }
                                // Rows are emitted only when host, user and key are all non-empty.
                                // Undated and comment lines produce nothing.
                                if (hostname != "" && username != "" && sessionKey != "")
                                {
                                    DataRow dataRow = Output1DataTable.NewRow();
                                    // Columns are filled by position, not by name. Host goes into
                                    // "Feature", user into "UserName" and key into "HostName", so
                                    // the column names do not match what they hold.
                                    dataRow[0] = hostname;
                                    dataRow[1] = username;
                                    dataRow[2] = sessionKey;
                                    // A date that fails to parse is swallowed and leaves that
                                    // column DBNull, so the session row is still kept.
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
                                        if (Colum8.Trim() != "")
                                        {
                                            dataRow[4] = Convert.ToDateTime(Colum8, provider);
                                        }
                                    }
                                    catch
                                    {
                                    }
                                    int num2 = 0;
                                    bool flag = false;
                                    // Each recorded index is consumed once and then removed. A
                                    // line already paired with a checkout is dropped here instead
                                    // of producing a row.
                                    while (num2 < ListIdList.Count)
                                    {
                                        if (count == Convert.ToInt32(ListIdList[num2]))
                                        {
                                            flag = true;
                                            ListIdList.RemoveAt(num2);
                                            break;
                                        }
                                        num2++;
                                    }
                                    if (!flag)
                                    {
                                        Output1DataTable.Rows.Add(dataRow);
                                        // A checkout with no check-in found later in the loaded
                                        // lines is reported as a current user, with the checkout
                                        // time parsed above (DBNull if it failed to parse).
                                        if (date_in.Trim() != "" && Colum8.Trim().Equals(""))
                                        {
                                            DataRow dataRow2 = OutputDataTable4CurrentUsers.NewRow();
                                            dataRow2[0] = hostname;
                                            dataRow2[1] = username;
                                            dataRow2[2] = sessionKey;
                                            dataRow2[3] = dataRow[3];
                                            OutputDataTable4CurrentUsers.Rows.Add(dataRow2);
                                        }
                                    }
                                }
                                count++;
                            }
                            // The stored position is the full line count, not the index of the
                            // last parsed line, so passing it back as LastrowID resumes at the
                            // first new line. The "Changed" column is set to CompleteLog, not to
                            // whether anything changed.
                            DataRow dataRow3 = Output3DataTable.NewRow();
                            dataRow3[0] = CompleteLog;
                            dataRow3[1] = Convert.ToInt64(TxtList.Count);
                            // The text of the final line is stored alongside the count. Count is
                            // at least one here because of the surrounding check.
                            dataRow3[2] = TxtList[TxtList.Count - 1].ToString();
                            Output3DataTable.Rows.Add(dataRow3);
                        }
                    }
                }
                // Tables that were never created are left out, so a caller must check for their
                // presence rather than assume three tables.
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
            catch (ArgumentOutOfRangeException ex)
            {
                throw ex;
            }
            catch (IOException ex2)
            {
                throw ex2;
            }
            catch (Exception ex3)
            {
                throw ex3;
            }
        }

        /// <summary>
        /// This table defines the session columns. The ordinal positions must stay in step with the
        /// positional writes in ReadData.
        /// </summary>
        private DataTable GetDataTableForOutPut1()
        {
            DataTable dataTable = new DataTable();
            DataColumn dataColumn = new DataColumn("Feature");
            dataColumn.DataType = Type.GetType("System.String");
            dataTable.Columns.Add(dataColumn);
            DataColumn dataColumn2 = new DataColumn("UserName");
            dataColumn2.DataType = Type.GetType("System.String");
            dataTable.Columns.Add(dataColumn2);
            DataColumn dataColumn3 = new DataColumn("HostName");
            dataColumn3.DataType = Type.GetType("System.String");
            dataTable.Columns.Add(dataColumn3);
            DataColumn dataColumn4 = new DataColumn("Data_Out");
            dataColumn4.DataType = Type.GetType("System.DateTime");
            dataTable.Columns.Add(dataColumn4);
            DataColumn dataColumn5 = new DataColumn("Data_In");
            dataColumn5.DataType = Type.GetType("System.DateTime");
            dataTable.Columns.Add(dataColumn5);
            return dataTable;
        }
        /// <summary>
        /// This table has one row per call with the resume data: the flag, the line count to pass
        /// back as LastrowID, and the last line's text.
        /// </summary>
        private DataTable GetDataTableForOutPut3()
        {
            DataTable dataTable = new DataTable();
            DataColumn dataColumn = new DataColumn("Changed");
            dataColumn.DataType = Type.GetType("System.Boolean");
            dataTable.Columns.Add(dataColumn);
            DataColumn dataColumn2 = new DataColumn("LastRowId");
            dataColumn2.DataType = Type.GetType("System.Int64");
            dataTable.Columns.Add(dataColumn2);
            DataColumn dataColumn3 = new DataColumn("LastRowString");
            dataColumn3.DataType = Type.GetType("System.String");
            dataTable.Columns.Add(dataColumn3);
            return dataTable;
        }
        /// <summary>
        /// This table matches the first four columns of OutPut1 and has no check-in column, since
        /// its rows have not closed yet.
        /// </summary>
        private DataTable GetDataTableForOutPut4()
        {
            DataTable dataTable = new DataTable();
            DataColumn dataColumn = new DataColumn("Feature");
            dataColumn.DataType = Type.GetType("System.String");
            dataTable.Columns.Add(dataColumn);
            DataColumn dataColumn2 = new DataColumn("UserName");
            dataColumn2.DataType = Type.GetType("System.String");
            dataTable.Columns.Add(dataColumn2);
            DataColumn dataColumn3 = new DataColumn("HostName");
            dataColumn3.DataType = Type.GetType("System.String");
            dataTable.Columns.Add(dataColumn3);
            DataColumn dataColumn4 = new DataColumn("Data_Out");
            dataColumn4.DataType = Type.GetType("System.DateTime");
            dataTable.Columns.Add(dataColumn4);
            return dataTable;
        }

    }
}
