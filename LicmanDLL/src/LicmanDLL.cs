using System;
using System.Collections;
using System.Text;
using System.Data;
using System.IO;



namespace LicmanDLL
{
    public  class Licman
    {

        public DataSet GetData(string FilePath,bool CompleteLog,long LastrowID,string LastRowString)
        {
            try
            {
                ArrayList Temparray = new ArrayList();
                Hashtable startRowVal = new Hashtable();
                Hashtable DictFeatReadInfo = new Hashtable();

                DataTable dt = new DataTable();
                DataTable dt2 = new DataTable();
                DataTable dt3 = new DataTable();
                DataTable dt4 = new DataTable();
                DataSet ds = new DataSet();
                
                int i = 0;
                bool noNewRows = false;
                string str1 = string.Empty;
                string str2 = string.Empty;
                string str3 = string.Empty;
                string str4 = string.Empty;
                string str5 = string.Empty;
                string str6 = string.Empty;
                string str7 = string.Empty;
                string str8 = string.Empty;
                string str9 = string.Empty;
                string str10 = string.Empty;
                string str11 = string.Empty;
                string str12 = string.Empty;
                string str13 = string.Empty;
                string str14 = string.Empty;
                string str15 = string.Empty;
                string strtime1 = string.Empty;
                string st16 = string.Empty;
                string strtime2 = string.Empty;
                if (FilePath.Trim() != string.Empty)
                {
                    // Read One file from Path
                    StreamReader sr = new StreamReader(FilePath,System.Text.Encoding.Default);
                    string str = string.Empty;
                    while (str != null)
                    {
                        str = sr.ReadLine();
                        if (str != null && str != string.Empty)
                        {
                            Temparray.Add(str.ToString());
                        }
                    }
                    sr.Close();

                    //geting all rows in the file
                    i = 0;
                    dt = GetDataTableForOutPut1();
                    dt2 = GetDataTableForOutPut1();
                    dt3 = GetDataTableForOutPut3();
                    dt4 = GetDataTableForOutPut4();
                    
                    // On an incremental call, LastrowID is the line count that dt4 returned last
                    // time, so reading resumes at the first line not yet seen. If the file has no
                    // more lines than that, nothing is parsed and dt4 gets no row.
                    if (CompleteLog == false)
                    {
                        if (LastrowID < Temparray.Count)
                        {
                            i = Convert.ToInt32(LastrowID); 
                        }
                        else
                        {
                            noNewRows = true;
                        }
                    }

                }
                // The line count covers only non-empty lines, because blank lines are never added
                // to Temparray. Row ids are therefore positions among non-empty lines, not
                // physical file lines.
                if (!noNewRows && Temparray.Count > 0)
                {
                    for (; i < Temparray.Count; i++)
                    {
                        str1 = string.Empty;
                        str3 = string.Empty;
                        str5 = string.Empty;
                        str8 = string.Empty;
                        str10 = string.Empty;
                        str12 = string.Empty;
                        str14 = string.Empty;
                        st16 = string.Empty;
                        strtime2 = string.Empty;
                        str8 = Temparray[i].ToString();
                        str8 = RemoveExtraSpace(str8);
                        string[] values = str8.Split(' ');
                        // A record that splits into fewer than nine tokens is taken to be wrapped
                        // onto the next line. The two lines are joined, and i is advanced so the
                        // continuation line is not parsed again as its own record. A short last
                        // line has nothing to join and fails alone in the try below.
                        if (values.Length<9 && i + 1 < Temparray.Count)
                        {
                            i = i + 1;
                            str8 = str8 + ' '+ Temparray[i].ToString();
                            str8 = RemoveExtraSpace(str8);
                            values = str8.Split(' ');
                        }
                        try
                        {
                            // A slash at index 2 of the first token marks the layout that has an
                            // extra token at index 2. That token is skipped, so every later field
                            // is read one index further on. The date is reordered by position:
                            // "12/05/09" becomes "09.05.12", followed by a space and the time
                            // token.
                            if (values[0].Trim().Substring(2, 1) == "/")
                            {
                                str1 = values[0].Trim().Substring(6, 2) + "." + values[0].Trim().Substring(3, 2) + "." + values[0].Trim().Substring(0, 2) + " " + values[1].Trim();
                                str3 = values[3].Trim();
                                str10 = values[4].Trim();
                                str5 = values[5].Trim();
                                str12 = values[6].Trim();
                                str14 = values[7].Trim();
                                st16 = values[8].Trim();
                                strtime2 = values[9].Trim();
                            }
                            else
                            {
                                str1 = values[0].Trim() + " " + values[1].Trim();
                                str3 = values[2].Trim();
                                str10 = values[3].Trim();
                                str5 = values[4].Trim();
                                str12 = values[5].Trim();
                                str14 = values[6].Trim();
                                st16 = values[7].Trim();
                                strtime2 = values[8].Trim();
                            }

                            DataRow row = dt.NewRow();
                            row[0] = str1;
                            row[1] = str3;
                            row[2] = str10;
                            row[3] = str5;
                            row[4] = str12;
                            row[5] = str14;
                            row[6] = st16;
                            row[7] = strtime2;

                            dt.Rows.Add(row);
                            // A request type of "1" opens a session. The first later line that
                            // matches its fields with request type "0" closes it and produces one
                            // row in dt3. Only that first match is used, because of the break.
                            if (str10.Trim().Equals("1"))
                            {
                                for (int j = i + 1; j < Temparray.Count; j++)
                                {
                                    str2 = string.Empty;
                                    str4 = string.Empty;
                                    str6 = string.Empty;
                                    str7 = string.Empty;
                                    str9 = string.Empty;
                                    str11 = string.Empty;
                                    str13 = string.Empty;
                                    str15 = string.Empty;
                                    strtime1 = string.Empty;
                                    str6 = Temparray[j].ToString();
                                    str6 = RemoveExtraSpace(str6);
                                    string[] values1 = str6.Split(' ');
                                    if (values1.Length<9)
                                    {
                                        j = j + 1;
                                        str6 = str6 + ' ' + Temparray[j].ToString();
                                        str6 = RemoveExtraSpace(str6);
                                        values1 = str6.Split(' ');

                                    }
                                    if (values1[0].Trim().Substring(2, 1) == "/")
                                    {
                                        str2 = values1[0].Trim().Substring(6, 2) + "." + values1[0].Trim().Substring(3, 2) + "." + values1[0].Trim().Substring(0, 2) + " " + values1[1].Trim();
                                        str4 = values1[3].Trim();
                                        str7 = values1[4].Trim();
                                        str9 = values1[5].Trim();
                                        str11 = values1[6].Trim();
                                        str13 = values1[7].Trim();
                                        str15 = values1[8].Trim();
                                        strtime1 = values1[9].Trim();
                                    }
                                    else
                                    {
                                        str2 = values1[0].Trim() + " " + values1[1].Trim();
                                        str4 = values1[2].Trim();
                                        str7 = values1[3].Trim();
                                        str9 = values1[4].Trim();
                                        str11 = values1[5].Trim();
                                        str13 = values1[6].Trim();
                                        str15 = values1[7].Trim();
                                        strtime1 = values1[8].Trim();
                                    }
                                    // Every comparison here has to hold before the later line
                                    // counts as the close of this session. If none matches before
                                    // the end of the log, the session gets no dt3 row.
                                    if (str4.Equals(str3) && str9.Equals(str5) && str11.Equals(str12) && str13.Equals(str14) && str7.Equals("0"))
                                    {
                                        DataRow row1 = dt3.NewRow();
                                        row1[0] = str1;
                                        row1[1] = str2;
                                        row1[2] = str3;
                                        row1[3] = str5;
                                        row1[4] = str12;
                                        row1[5] = str14;
                                        row1[6] = st16;
                                        dt3.Rows.Add(row1);
                                        break;
                                    }
                                }
                            }
                        }
                        catch { }
                    }
                    if (CompleteLog == true)
                    {
                        //user requested to send the complete log   

                        //this part is to just read the file and get the information of number of lic used for each feature
                        i = Temparray.Count - 1;
                        // The scan runs from the newest line back to the oldest. The first line
                        // met for each feature is therefore its most recent entry, and that
                        // entry's last field gives the number of licenses the feature holds now.
                        for (; i >= 0; i--)
                        {
                            str1 = string.Empty;
                            str3 = string.Empty;
                            str5 = string.Empty;
                            str8 = string.Empty;
                            str10 = string.Empty;
                            str12 = string.Empty;
                            str14 = string.Empty;
                            st16 = string.Empty;
                            strtime2 = string.Empty;
                            str8 = Temparray[i].ToString();
                            str8 = RemoveExtraSpace(str8);
                            string[] values = str8.Split(' ');
                            // When walking backward, a short line is the tail of a wrapped record,
                            // so the line before it is placed in front. The index then steps back
                            // past that head line. A short first line, such as a header, has no
                            // head before it and ends the walk.
                            if (values.Length < 9)
                            {
                                if (i == 0)
                                {
                                    break;
                                }
                                i = i - 1;
                                str8 = Temparray[i].ToString() + ' ' + str8;
                                str8 = RemoveExtraSpace(str8);
                                values = str8.Split(' ');
                            }

                            if (values[0].Trim().Substring(2, 1) == "/")
                            {
                                str1 = values[0].Trim().Substring(6, 2) + "." + values[0].Trim().Substring(3, 2) + "." + values[0].Trim().Substring(0, 2) + " " + values[1].Trim();
                                str3 = values[3].Trim();
                                str10 = values[4].Trim();
                                str5 = values[5].Trim();
                                str12 = values[6].Trim();
                                str14 = values[7].Trim();
                                st16 = values[8].Trim();
                                strtime2 = values[9].Trim();
                            }
                            else
                            {
                                str1 = values[0].Trim() + " " + values[1].Trim();
                                str3 = values[2].Trim();
                                str10 = values[3].Trim();
                                str5 = values[4].Trim();
                                str12 = values[5].Trim();
                                str14 = values[6].Trim();
                                st16 = values[7].Trim();
                                strtime2 = values[8].Trim();
                            }
                           
                        
                            // Only the first hit per feature is kept, so older lines never
                            // overwrite the newest count. A non-numeric count makes
                            // Convert.ToInt32 throw, and the exception reaches the caller.
                            if(!DictFeatReadInfo.ContainsKey(str14))
                            {
                                clsFeatureInfo objFeatInfo = new clsFeatureInfo();
                                objFeatInfo.RowNumber = i;
                                objFeatInfo.NoOfLicUsed = Convert.ToInt32(strtime2);
                                objFeatInfo.RowValue = str8;
                                DictFeatReadInfo.Add(str14,objFeatInfo);
                            }
                        }

                        // Hashtable enumeration order is unspecified, so dt2 rows may be grouped
                        // by feature in any order between runs.
                        foreach (DictionaryEntry dfe  in DictFeatReadInfo)
                        {
                            //for each feature name
                            clsFeatureInfo objFeatInfo=(clsFeatureInfo)dfe.Value;
                            // For each feature, the walk goes backward from its newest line and
                            // collects checkout lines until it has as many as the recorded license
                            // count. Those rows are the licenses the feature still holds.
                            i = objFeatInfo.RowNumber;
                            int KOUnit = 0;
                            for (; i >= 0; i--)
                            {
                                str1 = string.Empty;
                                str3 = string.Empty;
                                str5 = string.Empty;
                                str8 = string.Empty;
                                str10 = string.Empty;
                                str12 = string.Empty;
                                str14 = string.Empty;
                                st16 = string.Empty;
                                strtime2 = string.Empty;
                                str8 = Temparray[i].ToString();
                                str8 = RemoveExtraSpace(str8);
                                string[] values = str8.Split(' ');
                                if (values.Length < 9)
                                {
                                    if (i == 0)
                                    {
                                        break;
                                    }
                                    i = i - 1;
                                    str8 = Temparray[i].ToString() + ' ' + str8;
                                    str8 = RemoveExtraSpace(str8);
                                    values = str8.Split(' ');
                                }

                                if (values[0].Trim().Substring(2, 1) == "/")
                                {
                                    str1 = values[0].Trim().Substring(6, 2) + "." + values[0].Trim().Substring(3, 2) + "." + values[0].Trim().Substring(0, 2) + " " + values[1].Trim();
                                    str3 = values[3].Trim();
                                    str10 = values[4].Trim();
                                    str5 = values[5].Trim();
                                    str12 = values[6].Trim();
                                    str14 = values[7].Trim();
                                    st16 = values[8].Trim();
                                    strtime2 = values[9].Trim();
                                }
                                else
                                {
                                    str1 = values[0].Trim() + " " + values[1].Trim();
                                    str3 = values[2].Trim();
                                    str10 = values[3].Trim();
                                    str5 = values[4].Trim();
                                    str12 = values[5].Trim();
                                    str14 = values[6].Trim();
                                    st16 = values[7].Trim();
                                    strtime2 = values[8].Trim();
                                }

                                
                                if (str14.Trim().Equals(dfe.Key.ToString()))
                                {
                                    if (str10.Trim().Equals("1"))
                                    {
                                        // startRowVal holds the indexes of checkout lines already
                                        // paired with a later return. Those checkouts are no
                                        // longer held, so they are not counted.
                                        if (!startRowVal.ContainsKey(i))
                                        {
                                            // This check comes before the row is added, so a
                                            // feature whose current count is zero contributes no
                                            // rows at all.
                                            if (KOUnit.Equals(objFeatInfo.NoOfLicUsed))
                                            {
                                                break;
                                            }
                                            DataRow row = dt2.NewRow();
                                            row[0] = str1;
                                            row[1] = str3;
                                            row[2] = str10;
                                            row[3] = str5;
                                            row[4] = str12;
                                            row[5] = str14;
                                            row[6] = st16;
                                            row[7] = strtime2;
                                            dt2.Rows.Add(row);
                                            KOUnit = KOUnit + 1;
                                            // The walk stops once the count is reached. Older
                                            // checkouts beyond that number are left out even if
                                            // they were never paired with a return.
                                            if (KOUnit.Equals(objFeatInfo.NoOfLicUsed))
                                            {
                                                break;
                                            }

                                        }
                                    }
                                    else if (str10.Trim().Equals("0"))
                                    {
                                        //decending order
                                        for (int j = i-1; j >= 0; j--)
                                        {
                                            str1 = string.Empty;
                                            str2 = string.Empty;
                                            str4 = string.Empty;
                                            str6 = string.Empty;
                                            str7 = string.Empty;
                                            str9 = string.Empty;
                                            str11 = string.Empty;
                                            str13 = string.Empty;
                                            str15 = string.Empty;
                                            str6 = Temparray[j].ToString();
                                            str6 = RemoveExtraSpace(str6);
                                            string[] values1 = str6.Split(' ');
                                            // Same wrapped-record rule as above: the previous line
                                            // is the head, so it is prepended and j steps past it.
                                            if (values1.Length<9)
                                            {
                                                if (j == 0)
                                                {
                                                    break;
                                                }
                                                j = j - 1;
                                                str6 = Temparray[j].ToString() + ' ' + str6;
                                                str6 = RemoveExtraSpace(str6);
                                                values1 = str6.Split(' ');
                                            }
                                            if (values1[0].Trim().Substring(2, 1) == "/")
                                            {
                                                str2 = values1[0].Trim().Substring(6, 2) + "." + values1[0].Trim().Substring(3, 2) + "." + values1[0].Trim().Substring(0, 2) + " " + values1[1].Trim();
                                                str4 = values1[3].Trim();
                                                str7 = values1[4].Trim();
                                                str9 = values1[5].Trim();
                                                str11 = values1[6].Trim();
                                                str13 = values1[7].Trim();
                                                str15 = values1[8].Trim();
                                                strtime1 = values1[9].Trim();
                                            }
                                            else
                                            {
                                                str2 = values1[0].Trim() + " " + values1[1].Trim();
                                                str4 = values1[2].Trim();
                                                str7 = values1[3].Trim();
                                                str9 = values1[4].Trim();
                                                str11 = values1[5].Trim();
                                                str13 = values1[6].Trim();
                                                str15 = values1[7].Trim();
                                                strtime1 = values1[8].Trim();
                                            }
                                            if (str4.Equals(str3) && str9.Equals(str5) && str11.Equals(str12) && str13.Equals(str14) && str7.Equals("1"))
                                            {
                                                try
                                                {
                                                    // startRowVal is shared across all features, and its
                                                    // key is the line index. A second return that
                                                    // matches an already closed checkout makes Add
                                                    // throw, and the catch just ends the search for that
                                                    // return.
                                                    startRowVal.Add(j, str6);
                                                    break;
                                                }
                                                catch
                                                {
                                                    break;
                                                }
                                            }
                                        }
                                    }

                                }
                            }
                        }
                    }
                    // dt4 records the marker for the next call. LastRowId is the count of
                    // non-empty lines read, and LastRowString is the last of them. Temparray
                    // cannot be empty here because of the check above.
                    DataRow brow = dt4.NewRow();
                    brow[0] = CompleteLog;
                    brow[1] = Convert.ToInt64(Temparray.Count);
                    brow[2] = Temparray[Temparray.Count - 1].ToString();
                    
                    dt4.Rows.Add(brow);
                }
                // The four tables are always created, so all four are added. With a blank FilePath
                // they are plain tables with no columns and no rows.
                if (dt!=null)
                {
                    ds.Tables.Add(dt);
                }
                if (dt2!=null)
                {
                    ds.Tables.Add(dt2);

                }
                if (dt3!=null)
                {
                    ds.Tables.Add(dt3);
                }
                if (dt4!=null)
                {
                    ds.Tables.Add(dt4);
                }
                return ds;
            }
            catch (ArgumentOutOfRangeException exArg)
            {
                // Exceptions are passed on to the caller. Failures outside the per-line try, such
                // as a missing file, end the whole call.
                throw exArg;
            }
            catch (IOException exIO)
            {
                throw exIO;
            }
            catch (Exception ex)
            {
                throw ex;
            }
        }

        /// <summary>
        /// This layout is shared by dt, which holds every parsed entry, and dt2, which holds the
        /// licenses still held. All columns are strings, so dates and counts are kept exactly as
        /// text from the log.
        /// </summary>
        private DataTable GetDataTableForOutPut1()
        {
            DataTable dt = new DataTable();
            DataColumn column1 = new DataColumn("CurrentDateTime");
            column1.DataType = System.Type.GetType("System.String");
            dt.Columns.Add(column1);

            DataColumn column2 = new DataColumn("HostName");
            column2.DataType = System.Type.GetType("System.String");
            dt.Columns.Add(column2);

            DataColumn column3 = new DataColumn("RequestType");
            column3.DataType = System.Type.GetType("System.String");
            dt.Columns.Add(column3);

            DataColumn column4 = new DataColumn("UserName");
            column4.DataType = System.Type.GetType("System.String");
            dt.Columns.Add(column4);

            DataColumn column5 = new DataColumn("ProcessNumber");
            column5.DataType = System.Type.GetType("System.String");
            dt.Columns.Add(column5);

            DataColumn column6 = new DataColumn("ModuleNumber");
            column6.DataType = System.Type.GetType("System.String");
            dt.Columns.Add(column6);

            DataColumn column7 = new DataColumn("TotalNoLic");
            column7.DataType = System.Type.GetType("System.String");
            dt.Columns.Add(column7);

            DataColumn column8 = new DataColumn("NumberOfLicUsed");
            column8.DataType = System.Type.GetType("System.String");
            dt.Columns.Add(column8);

            return dt;
        }

        /// <summary>
        /// Each row is one finished session. StartTime comes from the checkout line and EndTime
        /// from the matching return line.
        /// </summary>
        private DataTable GetDataTableForOutPut3()
        {
            DataTable dt = new DataTable();
            DataColumn column1 = new DataColumn("StartTime");
            column1.DataType = System.Type.GetType("System.String");
            dt.Columns.Add(column1);

            DataColumn column2 = new DataColumn("EndTime");
            column2.DataType = System.Type.GetType("System.String");
            dt.Columns.Add(column2);

            DataColumn column3 = new DataColumn("HostName");
            column3.DataType = System.Type.GetType("System.String");
            dt.Columns.Add(column3);

            DataColumn column4 = new DataColumn("UserName");
            column4.DataType = System.Type.GetType("System.String");
            dt.Columns.Add(column4);

            DataColumn column5 = new DataColumn("ProcessNumber");
            column5.DataType = System.Type.GetType("System.String");
            dt.Columns.Add(column5);

            DataColumn column6 = new DataColumn("ModuleNumber");
            column6.DataType = System.Type.GetType("System.String");
            dt.Columns.Add(column6);

            DataColumn column7 = new DataColumn("TotalNoLic");
            column7.DataType = System.Type.GetType("System.String");
            dt.Columns.Add(column7);

            return dt;
        }


        /// <summary>
        /// This is the single marker row. Changed echoes CompleteLog, and LastRowId is the value to
        /// pass back as LastrowID on the next call.
        /// </summary>
        private DataTable GetDataTableForOutPut4()
        {
            DataTable dt = new DataTable();
            DataColumn column1 = new DataColumn("Changed");
            column1.DataType = System.Type.GetType("System.Boolean");
            dt.Columns.Add(column1);

            DataColumn column2 = new DataColumn("LastRowId");
            column2.DataType = System.Type.GetType("System.Int64");
            dt.Columns.Add(column2);

            DataColumn column3 = new DataColumn("LastRowString");
            column3.DataType = System.Type.GetType("System.String");
            dt.Columns.Add(column3);

            return dt;
        }


        /// <summary>
        /// Normalises one raw log line so that splitting on single spaces gives stable field
        /// positions. A line shorter than 33 characters makes Substring throw, and the line is then
        /// returned unchanged.
        /// </summary>
        private string RemoveExtraSpace(string Value)
        {
            try
            {
                string var=Value;
               
               // If the fixed-width column at characters 17 to 32 is all blank, the character at
               // index 18 is replaced with "EMPTY". This keeps a token in that slot, so the fields
               // after it do not shift left once spaces are collapsed.
               if (var.Substring(17,16).Trim(' ')=="")
               {
                   var = var.Substring(0, 18) + "EMPTY" + var.Substring(19);
                }
                // Control characters 1 and 2 are turned into spaces so that they act as separators
                // rather than parts of a token.
                var = var.Replace(Convert.ToChar(1), ' ').Replace(Convert.ToChar(2),' ').Trim(' ');
                
               // A single replace pass can leave double spaces, for example when three spaces
               // become two, so the loop repeats until no tab or double space remains after index
               // 0.
               while (var.LastIndexOf("  ") > 0 || var.LastIndexOf("\t") > 0)
               {
                    var = var.Replace("\t", " ");
                    var = var.Replace("  ", " ");
               }

                return var;
            }
            catch
            {
                return Value;
            }
        }

    }

    /// <summary>
    /// One entry per feature name, built during the backward scan. RowNumber is the index into the
    /// line list of the feature's newest line, and NoOfLicUsed is the count taken from that line.
    /// </summary>
    public class clsFeatureInfo
    {
        public int RowNumber
        {
            get;set;
        }

        public int NoOfLicUsed
        {
            get; set;
        }
        public string RowValue
        {
            get; set;
        }

    }

}
