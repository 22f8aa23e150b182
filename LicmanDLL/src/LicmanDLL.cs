/*
 * Parses a text log of license checkout and return records into a DataSet of four tables: every
 * parsed entry, licenses judged still held, finished sessions, and a one-row marker for resuming.
 * GetData reads the file into a list of non-empty lines, then makes a forward pass that parses
 * each record and pairs each checkout with the first later return that matches it. When the
 * complete log is requested, a backward pass finds each feature's latest used-license count, and a
 * second backward pass per feature collects up to that many checkouts that have no return. Every
 * line goes through RemoveExtraSpace before it is split on single spaces, and the three table
 * builders fix the column layouts that the parsing code fills by position. clsFeatureInfo carries
 * each feature's results from the first backward pass to the second.
 */
using System;
using System.Collections;
using System.Text;
using System.Data;
using System.IO;



namespace LicmanDLL
{
    /// <summary>
    /// Keeps no fields, so all state for a call lives in GetData's locals, and the resume point
    /// travels between calls only through the marker row that the caller hands back as LastrowID.
    /// </summary>
    public  class Licman
    {

        /// <summary>
        /// Returns four tables in a fixed order: entries, held, finished and marker. A blank
        /// FilePath skips reading and yields four tables with no columns and no rows. CompleteLog
        /// true parses from the first line and also fills heldTable, while false resumes at
        /// LastrowID and leaves heldTable with columns but no rows.
        /// </summary>
        public DataSet GetData(string FilePath,bool CompleteLog,long LastrowID,string LastRowString)
        {
            try
            {
                // Each non-empty line is held here in file order, and all later passes index into
                // it. Every row index stored elsewhere, such as pairedCheckoutRows keys,
                // clsFeatureInfo.RowNumber and the marker count, is a position in this list.
                ArrayList logLines = new ArrayList();
                // Keys are logLines indexes of checkout records already claimed by a later return
                // during the complete-log pass, and values are the joined checkout text. The same
                // backward walk both fills it and reads it.
                Hashtable pairedCheckoutRows = new Hashtable();
                // Maps each module number to a clsFeatureInfo built from that module's latest
                // record in the file. It is filled only when CompleteLog is true.
                Hashtable DictFeatReadInfo = new Hashtable();

                // These starting tables have no columns. They are replaced by the column layouts
                // only when a path is given, so a blank path returns four column-less tables.
                DataTable entriesTable = new DataTable();
                DataTable heldTable = new DataTable();
                DataTable finishedTable = new DataTable();
                DataTable markerTable = new DataTable();
                DataSet ds = new DataSet();
                
                // i is shared across the passes. It starts at 0 or at the resume index, moves past
                // continuation lines inside the forward loop, and is reset for each backward pass.
                int i = 0;
                bool noNewRows = false;
                string dateTime = string.Empty;
                string otherDateTime = string.Empty;
                string hostName = string.Empty;
                string otherHostName = string.Empty;
                string userName = string.Empty;
                string otherLine = string.Empty;
                string otherRequestType = string.Empty;
                string entryLine = string.Empty;
                string otherUserName = string.Empty;
                string requestType = string.Empty;
                string otherProcessNumber = string.Empty;
                string processNumber = string.Empty;
                string otherModuleNumber = string.Empty;
                string moduleNumber = string.Empty;
                string otherTotalNoLic = string.Empty;
                string otherNumberOfLicUsed = string.Empty;
                string totalNoLic = string.Empty;
                string numberOfLicUsed = string.Empty;
                // A blank path leaves logLines empty, so the parse block below is skipped and no
                // marker row is written.
                if (FilePath.Trim() != string.Empty)
                {
                    // Read One file from Path
                    StreamReader sr = new StreamReader(FilePath,System.Text.Encoding.Default);
                    string fileLine = string.Empty;
                    // fileLine starts empty rather than null so that the loop body runs. ReadLine
                    // returns null at end of file, which ends the loop.
                    while (fileLine != null)
                    {
                        fileLine = sr.ReadLine();
                        // Only lines that are exactly empty are dropped. A line made of spaces is
                        // kept and goes through the same parsing as any other line.
                        if (fileLine != null && fileLine != string.Empty)
                        {
                            logLines.Add(fileLine);
                        }
                    }
                    sr.Close();

                    //geting all rows in the file
                    i = 0;
                    // entriesTable and heldTable get separate instances of the same layout,
                    // because one DataTable can belong to only one DataSet.
                    entriesTable = GetDataTableForOutPut1();
                    heldTable = GetDataTableForOutPut1();
                    finishedTable = GetDataTableForOutPut3();
                    markerTable = GetDataTableForOutPut4();
                    
                    // On an incremental call, LastrowID is the line count that markerTable returned last
                    // time, so reading resumes at the first line not yet seen. If the file has no
                    // more lines than that, nothing is parsed and markerTable gets no row.
                    if (CompleteLog == false)
                    {
                        if (LastrowID < logLines.Count)
                        {
                            // Example: LastrowID 120 with 150 stored lines starts at index 120,
                            // which is the 121st non-empty line, and parses the 30 new ones.
                            i = Convert.ToInt32(LastrowID); 
                        }
                        else
                        {
                            noNewRows = true;
                        }
                    }

                }
                // The line count covers only non-empty lines, because blank lines are never added
                // to logLines. Row ids are therefore positions among non-empty lines, not
                // physical file lines.
                if (!noNewRows && logLines.Count > 0)
                {
                    // i begins at the resume index or at 0. It can advance by two in one iteration
                    // when a record is joined with its continuation line.
                    for (; i < logLines.Count; i++)
                    {
                        dateTime = string.Empty;
                        hostName = string.Empty;
                        userName = string.Empty;
                        entryLine = string.Empty;
                        requestType = string.Empty;
                        processNumber = string.Empty;
                        moduleNumber = string.Empty;
                        totalNoLic = string.Empty;
                        numberOfLicUsed = string.Empty;
                        entryLine = logLines[i].ToString();
                        entryLine = RemoveExtraSpace(entryLine);
                        // After cleanup the fields are separated by single spaces, so each token
                        // is one field, and the fixed indexes below depend on that. A line that
                        // RemoveExtraSpace returns unchanged can split into empty tokens instead.
                        string[] values = entryLine.Split(' ');
                        // A record that splits into fewer than nine tokens is taken to be wrapped
                        // onto the next line. The two lines are joined, and i is advanced so the
                        // continuation line is not parsed again as its own record. A short last
                        // line has nothing to join and fails alone in the try below.
                        if (values.Length<9 && i + 1 < logLines.Count)
                        {
                            i = i + 1;
                            entryLine = entryLine + ' '+ logLines[i].ToString();
                            // The joined text is cleaned again so that the seam between the two
                            // lines is also reduced to a single space.
                            entryLine = RemoveExtraSpace(entryLine);
                            values = entryLine.Split(' ');
                        }
                        try
                        {
                            // The third character of the first token picks the layout. With a
                            // slash, as in a first token 01/02/03, the date is rebuilt by
                            // reversing its three parts into 03.02.01, the time comes from
                            // values[1], values[2] is skipped, and the fields run from values[3]
                            // to values[9], so ten tokens are needed. Otherwise the first two
                            // tokens are taken as date and time unchanged.
                            if (values[0].Trim().Substring(2, 1) == "/")
                            {
                                dateTime = values[0].Trim().Substring(6, 2) + "." + values[0].Trim().Substring(3, 2) + "." + values[0].Trim().Substring(0, 2) + " " + values[1].Trim();
                                hostName = values[3].Trim();
                                requestType = values[4].Trim();
                                userName = values[5].Trim();
                                processNumber = values[6].Trim();
                                moduleNumber = values[7].Trim();
                                totalNoLic = values[8].Trim();
                                numberOfLicUsed = values[9].Trim();
                            }
                            else
                            {
                                // In this layout the fields run from values[2] to values[8], so
                                // nine tokens are enough. A shorter record makes an index throw,
                                // and the catch below drops it.
                                dateTime = values[0].Trim() + " " + values[1].Trim();
                                hostName = values[2].Trim();
                                requestType = values[3].Trim();
                                userName = values[4].Trim();
                                processNumber = values[5].Trim();
                                moduleNumber = values[6].Trim();
                                totalNoLic = values[7].Trim();
                                numberOfLicUsed = values[8].Trim();
                            }

                            // The entry row is added before the pairing search, so a checkout
                            // stays in entriesTable even when the search finds no return or
                            // throws.
                            DataRow row = entriesTable.NewRow();
                            row[0] = dateTime;
                            row[1] = hostName;
                            row[2] = requestType;
                            row[3] = userName;
                            row[4] = processNumber;
                            row[5] = moduleNumber;
                            row[6] = totalNoLic;
                            row[7] = numberOfLicUsed;

                            entriesTable.Rows.Add(row);
                            // A request type of "1" opens a session. The first later line that
                            // matches its fields with request type "0" closes it and produces one
                            // row in finishedTable. Only that first match is used, because of the break.
                            if (requestType.Trim().Equals("1"))
                            {
                                // The search runs forward from this record to the end of the whole
                                // file. In an incremental call, checkouts from lines read on
                                // earlier calls are not parsed again, so a return that appears in
                                // the new lines for such a checkout produces no finished row.
                                for (int j = i + 1; j < logLines.Count; j++)
                                {
                                    otherDateTime = string.Empty;
                                    otherHostName = string.Empty;
                                    otherLine = string.Empty;
                                    otherRequestType = string.Empty;
                                    otherUserName = string.Empty;
                                    otherProcessNumber = string.Empty;
                                    otherModuleNumber = string.Empty;
                                    otherTotalNoLic = string.Empty;
                                    otherNumberOfLicUsed = string.Empty;
                                    otherLine = logLines[j].ToString();
                                    otherLine = RemoveExtraSpace(otherLine);
                                    string[] otherValues = otherLine.Split(' ');
                                    // A short line is joined with the next one, as in the outer
                                    // loop. When the short line is the last in the log, reading
                                    // logLines[j] past the end throws, and the outer catch ends
                                    // the search with no finished row.
                                    if (otherValues.Length<9)
                                    {
                                        j = j + 1;
                                        otherLine = otherLine + ' ' + logLines[j].ToString();
                                        otherLine = RemoveExtraSpace(otherLine);
                                        otherValues = otherLine.Split(' ');

                                    }
                                    // Any later line that fails to parse here throws to the outer
                                    // catch. An unparseable line between a checkout and its return
                                    // therefore ends the search before the return is reached.
                                    if (otherValues[0].Trim().Substring(2, 1) == "/")
                                    {
                                        otherDateTime = otherValues[0].Trim().Substring(6, 2) + "." + otherValues[0].Trim().Substring(3, 2) + "." + otherValues[0].Trim().Substring(0, 2) + " " + otherValues[1].Trim();
                                        otherHostName = otherValues[3].Trim();
                                        otherRequestType = otherValues[4].Trim();
                                        otherUserName = otherValues[5].Trim();
                                        otherProcessNumber = otherValues[6].Trim();
                                        otherModuleNumber = otherValues[7].Trim();
                                        otherTotalNoLic = otherValues[8].Trim();
                                        otherNumberOfLicUsed = otherValues[9].Trim();
                                    }
                                    else
                                    {
                                        otherDateTime = otherValues[0].Trim() + " " + otherValues[1].Trim();
                                        otherHostName = otherValues[2].Trim();
                                        otherRequestType = otherValues[3].Trim();
                                        otherUserName = otherValues[4].Trim();
                                        otherProcessNumber = otherValues[5].Trim();
                                        otherModuleNumber = otherValues[6].Trim();
                                        otherTotalNoLic = otherValues[7].Trim();
                                        otherNumberOfLicUsed = otherValues[8].Trim();
                                    }
                                    // Every comparison here has to hold before the later line
                                    // counts as the close of this session. If none matches before
                                    // the end of the log, the session gets no finishedTable row.
                                    if (otherHostName.Equals(hostName) && otherUserName.Equals(userName) && otherProcessNumber.Equals(processNumber) && otherModuleNumber.Equals(moduleNumber) && otherRequestType.Equals("0"))
                                    {
                                        // The start time comes from the checkout and the end time
                                        // from the return. All other fields are copied from the
                                        // checkout, and the return's counts are not stored.
                                        DataRow finishedRow = finishedTable.NewRow();
                                        finishedRow[0] = dateTime;
                                        finishedRow[1] = otherDateTime;
                                        finishedRow[2] = hostName;
                                        finishedRow[3] = userName;
                                        finishedRow[4] = processNumber;
                                        finishedRow[5] = moduleNumber;
                                        finishedRow[6] = totalNoLic;
                                        finishedTable.Rows.Add(finishedRow);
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
                        i = logLines.Count - 1;
                        // Walking from the end means the first record met for each module is its
                        // latest one. Only that first record is stored, so NoOfLicUsed is the
                        // count logged at the feature's last record.
                        for (; i >= 0; i--)
                        {
                            dateTime = string.Empty;
                            hostName = string.Empty;
                            userName = string.Empty;
                            entryLine = string.Empty;
                            requestType = string.Empty;
                            processNumber = string.Empty;
                            moduleNumber = string.Empty;
                            totalNoLic = string.Empty;
                            numberOfLicUsed = string.Empty;
                            entryLine = logLines[i].ToString();
                            entryLine = RemoveExtraSpace(entryLine);
                            string[] values = entryLine.Split(' ');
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
                                entryLine = logLines[i].ToString() + ' ' + entryLine;
                                entryLine = RemoveExtraSpace(entryLine);
                                values = entryLine.Split(' ');
                            }

                            // This pass and the per-feature walks after it have no per-line try. A
                            // record that fails to parse, or a used count that Convert.ToInt32
                            // cannot read, throws out of GetData through the handlers at the end.
                            if (values[0].Trim().Substring(2, 1) == "/")
                            {
                                dateTime = values[0].Trim().Substring(6, 2) + "." + values[0].Trim().Substring(3, 2) + "." + values[0].Trim().Substring(0, 2) + " " + values[1].Trim();
                                hostName = values[3].Trim();
                                requestType = values[4].Trim();
                                userName = values[5].Trim();
                                processNumber = values[6].Trim();
                                moduleNumber = values[7].Trim();
                                totalNoLic = values[8].Trim();
                                numberOfLicUsed = values[9].Trim();
                            }
                            else
                            {
                                dateTime = values[0].Trim() + " " + values[1].Trim();
                                hostName = values[2].Trim();
                                requestType = values[3].Trim();
                                userName = values[4].Trim();
                                processNumber = values[5].Trim();
                                moduleNumber = values[6].Trim();
                                totalNoLic = values[7].Trim();
                                numberOfLicUsed = values[8].Trim();
                            }
                           
                        
                            if(!DictFeatReadInfo.ContainsKey(moduleNumber))
                            {
                                clsFeatureInfo objFeatInfo = new clsFeatureInfo();
                                objFeatInfo.RowNumber = i;
                                objFeatInfo.NoOfLicUsed = Convert.ToInt32(numberOfLicUsed);
                                objFeatInfo.RowValue = entryLine;
                                DictFeatReadInfo.Add(moduleNumber,objFeatInfo);
                            }
                        }

                        // Hashtable enumeration order is unspecified, so heldTable rows may be grouped
                        // by feature in any order between runs.
                        foreach (DictionaryEntry featureEntry  in DictFeatReadInfo)
                        {
                            //for each feature name
                            clsFeatureInfo objFeatInfo=(clsFeatureInfo)featureEntry.Value;
                            // Each feature walk starts at its latest record and runs toward the
                            // top, so it meets returns before the checkouts they close. A return
                            // adds its checkout's index to pairedCheckoutRows before the walk
                            // reaches that checkout.
                            i = objFeatInfo.RowNumber;
                            // heldCount counts the rows added for this feature only, and it starts
                            // again at zero for the next feature.
                            int heldCount = 0;
                            for (; i >= 0; i--)
                            {
                                dateTime = string.Empty;
                                hostName = string.Empty;
                                userName = string.Empty;
                                entryLine = string.Empty;
                                requestType = string.Empty;
                                processNumber = string.Empty;
                                moduleNumber = string.Empty;
                                totalNoLic = string.Empty;
                                numberOfLicUsed = string.Empty;
                                entryLine = logLines[i].ToString();
                                entryLine = RemoveExtraSpace(entryLine);
                                string[] values = entryLine.Split(' ');
                                if (values.Length < 9)
                                {
                                    if (i == 0)
                                    {
                                        break;
                                    }
                                    // Joining steps i back to the head line, so i is the index of
                                    // the record's first line. The return search does the same
                                    // with j, which keeps pairedCheckoutRows keys and the lookup
                                    // below in step for wrapped records.
                                    i = i - 1;
                                    entryLine = logLines[i].ToString() + ' ' + entryLine;
                                    entryLine = RemoveExtraSpace(entryLine);
                                    values = entryLine.Split(' ');
                                }

                                if (values[0].Trim().Substring(2, 1) == "/")
                                {
                                    dateTime = values[0].Trim().Substring(6, 2) + "." + values[0].Trim().Substring(3, 2) + "." + values[0].Trim().Substring(0, 2) + " " + values[1].Trim();
                                    hostName = values[3].Trim();
                                    requestType = values[4].Trim();
                                    userName = values[5].Trim();
                                    processNumber = values[6].Trim();
                                    moduleNumber = values[7].Trim();
                                    totalNoLic = values[8].Trim();
                                    numberOfLicUsed = values[9].Trim();
                                }
                                else
                                {
                                    dateTime = values[0].Trim() + " " + values[1].Trim();
                                    hostName = values[2].Trim();
                                    requestType = values[3].Trim();
                                    userName = values[4].Trim();
                                    processNumber = values[5].Trim();
                                    moduleNumber = values[6].Trim();
                                    totalNoLic = values[7].Trim();
                                    numberOfLicUsed = values[8].Trim();
                                }

                                
                                // Records of other modules are passed over. The walk continues
                                // through them toward the top unless this feature's held limit is
                                // reached.
                                if (moduleNumber.Trim().Equals(featureEntry.Key.ToString()))
                                {
                                    // Only request types "1" and "0" take part. A record of this
                                    // module with any other type is passed over.
                                    if (requestType.Trim().Equals("1"))
                                    {
                                        // pairedCheckoutRows holds the indexes of checkout lines already
                                        // paired with a later return. Those checkouts are no
                                        // longer held, so they are not counted.
                                        if (!pairedCheckoutRows.ContainsKey(i))
                                        {
                                            if (heldCount.Equals(objFeatInfo.NoOfLicUsed))
                                            {
                                                break;
                                            }
                                            // The held row copies the checkout's own fields,
                                            // including the used count logged on that checkout
                                            // line, not the feature's latest count.
                                            DataRow row = heldTable.NewRow();
                                            row[0] = dateTime;
                                            row[1] = hostName;
                                            row[2] = requestType;
                                            row[3] = userName;
                                            row[4] = processNumber;
                                            row[5] = moduleNumber;
                                            row[6] = totalNoLic;
                                            row[7] = numberOfLicUsed;
                                            heldTable.Rows.Add(row);
                                            heldCount = heldCount + 1;
                                            if (heldCount.Equals(objFeatInfo.NoOfLicUsed))
                                            {
                                                break;
                                            }

                                        }
                                    }
                                    else if (requestType.Trim().Equals("0"))
                                    {
                                        //decending order
                                        for (int j = i-1; j >= 0; j--)
                                        {
                                            dateTime = string.Empty;
                                            otherDateTime = string.Empty;
                                            otherHostName = string.Empty;
                                            otherLine = string.Empty;
                                            otherRequestType = string.Empty;
                                            otherUserName = string.Empty;
                                            otherProcessNumber = string.Empty;
                                            otherModuleNumber = string.Empty;
                                            otherTotalNoLic = string.Empty;
                                            // Each earlier line is parsed the same way as above.
                                            // The nearest checkout that matches host, user,
                                            // process and module ends the search, and its
                                            // head-line index j becomes the key recorded below.
                                            otherLine = logLines[j].ToString();
                                            otherLine = RemoveExtraSpace(otherLine);
                                            string[] otherValues = otherLine.Split(' ');
                                            if (otherValues.Length<9)
                                            {
                                                // A short first line has no head before it, so the
                                                // search ends there without a match and this return
                                                // claims no checkout.
                                                if (j == 0)
                                                {
                                                    break;
                                                }
                                                j = j - 1;
                                                otherLine = logLines[j].ToString() + ' ' + otherLine;
                                                otherLine = RemoveExtraSpace(otherLine);
                                                otherValues = otherLine.Split(' ');
                                            }
                                            if (otherValues[0].Trim().Substring(2, 1) == "/")
                                            {
                                                otherDateTime = otherValues[0].Trim().Substring(6, 2) + "." + otherValues[0].Trim().Substring(3, 2) + "." + otherValues[0].Trim().Substring(0, 2) + " " + otherValues[1].Trim();
                                                otherHostName = otherValues[3].Trim();
                                                otherRequestType = otherValues[4].Trim();
                                                otherUserName = otherValues[5].Trim();
                                                otherProcessNumber = otherValues[6].Trim();
                                                otherModuleNumber = otherValues[7].Trim();
                                                otherTotalNoLic = otherValues[8].Trim();
                                                otherNumberOfLicUsed = otherValues[9].Trim();
                                            }
                                            else
                                            {
                                                otherDateTime = otherValues[0].Trim() + " " + otherValues[1].Trim();
                                                otherHostName = otherValues[2].Trim();
                                                otherRequestType = otherValues[3].Trim();
                                                otherUserName = otherValues[4].Trim();
                                                otherProcessNumber = otherValues[5].Trim();
                                                otherModuleNumber = otherValues[6].Trim();
                                                otherTotalNoLic = otherValues[7].Trim();
                                                otherNumberOfLicUsed = otherValues[8].Trim();
                                            }
                                            // The match requires request type "1" on the earlier
                                            // line. Comparing the module also keeps a return of
                                            // one feature from claiming another feature's
                                            // checkout.
                                            if (otherHostName.Equals(hostName) && otherUserName.Equals(userName) && otherProcessNumber.Equals(processNumber) && otherModuleNumber.Equals(moduleNumber) && otherRequestType.Equals("1"))
                                            {
                                                try
                                                {
                                                    // pairedCheckoutRows is shared across all features, and its
                                                    // key is the line index. A second return that
                                                    // matches an already closed checkout makes Add
                                                    // throw, and the catch just ends the search for that
                                                    // return.
                                                    pairedCheckoutRows.Add(j, otherLine);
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
                    // markerTable records the marker for the next call. LastRowId is the count of
                    // non-empty lines read, and LastRowString is the last of them. logLines
                    // cannot be empty here because of the check above.
                    DataRow markerRow = markerTable.NewRow();
                    // Changed stores this call's CompleteLog flag.
                    markerRow[0] = CompleteLog;
                    markerRow[1] = Convert.ToInt64(logLines.Count);
                    markerRow[2] = logLines[logLines.Count - 1].ToString();
                    
                    markerTable.Rows.Add(markerRow);
                }
                // Each table variable holds a DataTable from its declaration on, so the DataSet
                // receives four tables in this order. Callers can read them by index: 0 entries, 1
                // held, 2 finished, 3 marker.
                if (entriesTable!=null)
                {
                    ds.Tables.Add(entriesTable);
                }
                if (heldTable!=null)
                {
                    ds.Tables.Add(heldTable);

                }
                if (finishedTable!=null)
                {
                    ds.Tables.Add(finishedTable);
                }
                if (markerTable!=null)
                {
                    ds.Tables.Add(markerTable);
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
        /// This layout is shared by entriesTable, which holds every parsed entry, and heldTable, which holds the
        /// licenses still held. All columns are strings, so dates and counts are kept exactly as
        /// text from the log.
        /// </summary>
        private DataTable GetDataTableForOutPut1()
        {
            DataTable dt = new DataTable();
            // Column order matters, because GetData fills rows by index 0 to 7. Inserting or
            // reordering a column here shifts every value into the wrong column.
            DataColumn dateTimeColumn = new DataColumn("CurrentDateTime");
            dateTimeColumn.DataType = System.Type.GetType("System.String");
            dt.Columns.Add(dateTimeColumn);

            DataColumn hostNameColumn = new DataColumn("HostName");
            hostNameColumn.DataType = System.Type.GetType("System.String");
            dt.Columns.Add(hostNameColumn);

            DataColumn requestTypeColumn = new DataColumn("RequestType");
            requestTypeColumn.DataType = System.Type.GetType("System.String");
            dt.Columns.Add(requestTypeColumn);

            DataColumn userNameColumn = new DataColumn("UserName");
            userNameColumn.DataType = System.Type.GetType("System.String");
            dt.Columns.Add(userNameColumn);

            DataColumn processNumberColumn = new DataColumn("ProcessNumber");
            processNumberColumn.DataType = System.Type.GetType("System.String");
            dt.Columns.Add(processNumberColumn);

            DataColumn moduleNumberColumn = new DataColumn("ModuleNumber");
            moduleNumberColumn.DataType = System.Type.GetType("System.String");
            dt.Columns.Add(moduleNumberColumn);

            DataColumn totalNoLicColumn = new DataColumn("TotalNoLic");
            totalNoLicColumn.DataType = System.Type.GetType("System.String");
            dt.Columns.Add(totalNoLicColumn);

            DataColumn numberOfLicUsedColumn = new DataColumn("NumberOfLicUsed");
            numberOfLicUsedColumn.DataType = System.Type.GetType("System.String");
            dt.Columns.Add(numberOfLicUsedColumn);

            return dt;
        }

        /// <summary>
        /// Builds the finished-session layout of seven string columns: start and end times, then
        /// the checkout's host, user, process, module and total, which GetData fills by index 0 to
        /// 6. It has no request type or used count, because each row stands for a checkout and
        /// return pair.
        /// </summary>
        private DataTable GetDataTableForOutPut3()
        {
            DataTable dt = new DataTable();
            DataColumn startTimeColumn = new DataColumn("StartTime");
            startTimeColumn.DataType = System.Type.GetType("System.String");
            dt.Columns.Add(startTimeColumn);

            DataColumn endTimeColumn = new DataColumn("EndTime");
            endTimeColumn.DataType = System.Type.GetType("System.String");
            dt.Columns.Add(endTimeColumn);

            DataColumn hostNameColumn = new DataColumn("HostName");
            hostNameColumn.DataType = System.Type.GetType("System.String");
            dt.Columns.Add(hostNameColumn);

            DataColumn userNameColumn = new DataColumn("UserName");
            userNameColumn.DataType = System.Type.GetType("System.String");
            dt.Columns.Add(userNameColumn);

            DataColumn processNumberColumn = new DataColumn("ProcessNumber");
            processNumberColumn.DataType = System.Type.GetType("System.String");
            dt.Columns.Add(processNumberColumn);

            DataColumn moduleNumberColumn = new DataColumn("ModuleNumber");
            moduleNumberColumn.DataType = System.Type.GetType("System.String");
            dt.Columns.Add(moduleNumberColumn);

            DataColumn totalNoLicColumn = new DataColumn("TotalNoLic");
            totalNoLicColumn.DataType = System.Type.GetType("System.String");
            dt.Columns.Add(totalNoLicColumn);

            return dt;
        }


        /// <summary>
        /// Builds the one-row marker layout. Its columns are typed Boolean, Int64 and String, so
        /// the line count comes back as a long, the type of GetData's LastrowID parameter.
        /// </summary>
        private DataTable GetDataTableForOutPut4()
        {
            DataTable dt = new DataTable();
            DataColumn changedColumn = new DataColumn("Changed");
            changedColumn.DataType = System.Type.GetType("System.Boolean");
            dt.Columns.Add(changedColumn);

            DataColumn lastRowIdColumn = new DataColumn("LastRowId");
            lastRowIdColumn.DataType = System.Type.GetType("System.Int64");
            dt.Columns.Add(lastRowIdColumn);

            DataColumn lastRowStringColumn = new DataColumn("LastRowString");
            lastRowStringColumn.DataType = System.Type.GetType("System.String");
            dt.Columns.Add(lastRowStringColumn);

            return dt;
        }


        /// <summary>
        /// Normalizes one log line so that Split(' ') yields one token per field. Control
        /// characters 1 and 2 become spaces, the ends are trimmed, and tabs and repeated spaces are
        /// collapsed to single spaces. A line shorter than 33 characters fails at Substring, so it
        /// is returned exactly as given, with nothing collapsed.
        /// </summary>
        private string RemoveExtraSpace(string rawLine)
        {
            try
            {
                string line=rawLine;
               
               // If the 16 characters from index 17 are all spaces, the character at index 18 is
               // replaced by EMPTY. That keeps a token in this place when the spaces are
               // collapsed, so the later fields do not shift left by one.
               if (line.Substring(17,16).Trim(' ')=="")
               {
                   line = line.Substring(0, 18) + "EMPTY" + line.Substring(19);
                }
                line = line.Replace(Convert.ToChar(1), ' ').Replace(Convert.ToChar(2),' ').Trim(' ');
                
               // Each Replace pass only halves a run of spaces, so the loop repeats until none are
               // left: for example, four spaces become two and then one. Because the test is
               // greater than zero, a tab found only at index 0 does not start the loop.
               while (line.LastIndexOf("  ") > 0 || line.LastIndexOf("\t") > 0)
               {
                    line = line.Replace("\t", " ");
                    line = line.Replace("  ", " ");
               }

                return line;
            }
            catch
            {
                return rawLine;
            }
        }

    }

    /// <summary>
    /// Carries what the first backward pass learned about one feature into the second pass.
    /// RowNumber is the logLines index where that feature's latest record begins, NoOfLicUsed is
    /// the used count parsed from it and caps that feature's held rows, and RowValue is the joined,
    /// cleaned record text.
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
