/*
 * Reads the patterns in tblWildcard and adds every matching name to its group. Each pattern is
 * split into literal words and single "*" separators, and one of three matching strategies is
 * picked from the wildcard characters it holds. For each pattern, the names of its item type are
 * read from their own table, trimmed and tested one by one; the '?'-aware helpers below do the
 * position-wise and anywhere-in-the-name checks for the main loop. For a matched name, the process
 * first counts the rows that already exist in that type's junction table and inserts a row only
 * when the count is zero. The current pattern, name and SQL text are held in instance fields that
 * the loop overwrites as it goes. DebugLog writes progress lines when a registry switch turns it
 * on.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.IO;
using Microsoft.Practices.EnterpriseLibrary.Data;
using Microsoft.Win32;
namespace GroupAdminWildCard_DLL
{
    /// <summary>
    /// Matches names from tblAppName, tblServerNames, tblUserDetails and tblHostDetails against the
    /// patterns in tblWildcard, and adds any missing rows to the matching group junction table. The
    /// fields below hold state for the row being processed, so a single instance should not run
    /// GroupAdminWildcardProcess on more than one thread at a time.
    /// </summary>
    public class GroupAdminWildCard
    {

        #region "Global Variables"

        /// <summary>
        /// Reused for several SQL texts in turn: the tblWildcard select, then the name select for
        /// each pattern, and then the insert statement for a matched name. Because one field
        /// carries all of them, each step reads whatever the step before it left here, so the order
        /// of assignments below matters.
        /// </summary>
        private string strQuery = string.Empty;

        /// <summary>
        /// Trimmed pattern text of the current tblWildcard row. Case 2 compares names against it
        /// character by character, and case 1 uses it in the IndexOf test. It must therefore hold
        /// the current pattern before any name of that pattern is matched.
        /// </summary>
        private string strWildcard = string.Empty;

        private string strWildcardName = string.Empty;

        private string strStarPosition = string.Empty;

        /// <summary>
        /// Trimmed name of the row being tested. It is reset for each name row. After a HostIPv4 or
        /// HostIPv6 match it is overwritten with the row's host name before the count and insert
        /// run, so at that point it holds the value that is actually stored.
        /// </summary>
        private string strItem = string.Empty;

        private int iStarCount = 0;

        private int iQuestCount = 0;

        /// <summary>
        /// Selects the matching strategy for the current pattern. 1 means the pattern has both '*'
        /// and '?', 2 means it has only '?' or no wildcard character at all, and 3 means it has
        /// only '*'. The value is set once per pattern row and then read for every candidate name.
        /// </summary>
        private int iCase = 0;

        #endregion


        #region "DebugLog"
        /// <summary>
        /// Appends a time-stamped line to FENROTORFlexReportDebug.log, but only when the registry
        /// DebugLog value is a nonzero integer. Every exception is swallowed here, so logging can
        /// never make the caller fail.
        /// </summary>
        private void DebugLog(String ErrorMessage)
        {
            // The outer try covers the registry read, the path handling and the file write, so a
            // bad temp path or a log file that cannot be opened ends in the empty catch at the
            // bottom and not in the caller.
            try
            {
                bool log;
                string tempPath = null;

                log = false;

                // OpenSubKey called with only a name opens the key read-only, and it returns null
                // when the key does not exist under HKEY_LOCAL_MACHINE. Both settings below are
                // read from this one key.
                RegistryKey key = Registry.LocalMachine.OpenSubKey("SOFTWARE\\FENROTOR World\\FENROTOR FlexReport Core");
                if (key != null)
                {
                    try
                    {
                        // The value is read as an integer first and then turned into a bool, so
                        // "1" or any other nonzero number turns logging on and "0" turns it off. A
                        // value that is not numeric throws, leaves logging off, and is ignored by
                        // the empty catch.
                        log = System.Convert.ToBoolean(System.Convert.ToInt32((key.GetValue("DebugLog", "0")).ToString()));
                        // The optional temp value names the folder for the log. When the value is
                        // missing, the default empty string is returned, and that empty string
                        // later selects the system temp folder.
                        tempPath = (key.GetValue("temp", "")).ToString();
                    }
                    catch
                    {
                    }
                }
                key.Close();

                // When logging is off, the method returns without touching the file system. Calls
                // made while logging is off therefore cost only the registry read.
                if (log)
                {
                    if (string.IsNullOrEmpty(tempPath))
                    {
                        // Path.GetTempPath already ends with a directory separator, so in both
                        // branches the log file name can be appended without adding one.
                        tempPath = System.IO.Path.GetTempPath();
                    }
                    else
                    {
                        // Environment variables in the registry path are expanded and the path is
                        // made absolute. Any trailing backslashes are trimmed and exactly one is
                        // added back, so the file name can be appended directly.
                        tempPath = System.IO.Path.GetFullPath(System.Environment.ExpandEnvironmentVariables(tempPath)).TrimEnd('\\') + @"\";
                    }

                    // A StreamWriter opened with append set to true creates the log file when it
                    // is missing and otherwise writes at its end. The using block closes the file
                    // after each line, so every call opens and closes it again and no handle is
                    // held between calls.
                    using (StreamWriter sw = new StreamWriter(tempPath + "FENROTORFlexReportDebug.log", true))
                    {
                        // DateTime.Now.ToString() gives local time in the current culture's
                        // default format, so the layout of the stamp depends on the settings of
                        // the machine that writes the line.
                        sw.WriteLine(DateTime.Now.ToString() + " " + ErrorMessage);
                    }
                }
            }
            catch
            {
            }

        }
        #endregion

        #region "GroupAdminWildcardProcess"

        /// <summary>
        /// Each tblWildcard row gives an item type, a pattern and a group. Every name of that type
        /// is tested against the pattern, and each name that matches is added to the group unless
        /// the membership already exists. Exceptions propagate to the caller, so the "ended" log
        /// line is written only after a full run.
        /// </summary>
        public void GroupAdminWildcardProcess()
        {
            // Each of the three catch clauses below rethrows the exception object it caught, so no
            // error is handled, logged or converted in this method.
            try
            {
                DebugLog("GroupAdminWildcardProcess started");

                DataSet dsWildcards = null;
                System.Data.Common.DbCommand cmdQuery;
                // CreateDatabase with no name returns the default database configured for the
                // application in the Enterprise Library data settings. This single Database object
                // serves every select, count and insert of the run.
                Database db = DatabaseFactory.CreateDatabase();
                DebugLog("GroupAdminWildcardProcess db created");

                // All pattern rows are loaded into memory before any matching starts. The query
                // has no ORDER BY, so rows are processed in whatever order the server returns
                // them.
                strQuery = "SELECT ItemType,Wildcard,ItemGroup FROM tblWildcard";
                cmdQuery = db.GetSqlStringCommand(strQuery);
                // A CommandTimeout of 0 means no timeout in ADO.NET, so long scans and inserts are
                // never cut off by the client.
                cmdQuery.CommandTimeout = 0;
                // ExecuteDataSet fills a new DataSet, and the pattern rows are read from its first
                // table, both for the logged count and for the loop.
                dsWildcards = db.ExecuteDataSet(cmdQuery);
                DebugLog("GroupAdminWildcardProcess strQuery executed, count=" + dsWildcards.Tables[0].Rows.Count.ToString());
                // With no pattern rows nothing else is queried, and control goes straight to the
                // ended log line.
                if (dsWildcards.Tables[0].Rows.Count > 0)
                {
                    // Each pattern row is handled on its own. Its parts list, star count and word
                    // buffers are created fresh here, while iCase, strWildcard and the other
                    // fields are overwritten for it.
                    foreach (DataRow drowWildcard in dsWildcards.Tables[0].Rows)
                    {
                        // Split form of the pattern. Runs of literal text and single "*" entries
                        // alternate, and consecutive stars are collapsed into one entry. For
                        // example, "ab**c?d*" becomes ["ab","*","c?d","*"] with iNoOfStar = 2.
                        List<string> lstWildcardParts = new List<string>();
                        // strWord collects the literal characters between stars during the split,
                        // and strLastChar records the last pattern character the split loop has
                        // seen.
                        string strWord = string.Empty;
                        string strLastChar = string.Empty;
                        strWildcard = string.Empty;
                        // This is only a starting value. bMatched is cleared again for every name
                        // inside the item loop, and only the strategy branch for the pattern sets
                        // it.
                        bool bMatched = false;
                        strWildcardName = string.Empty;
                        // Counts the "*" entries in lstWildcardParts after collapsing. The
                        // matching branches below pick their strategy from this count: 1, 2, or 3
                        // and above.
                        int iNoOfStar = 0;

                        // Outer spaces are removed from the pattern, so " a*" and "a*" behave the
                        // same. Inner spaces stay part of the literal words and must match
                        // characters in the name.
                        strWildcard = drowWildcard["Wildcard"].ToString().Trim();

                        // An empty or blank pattern is skipped entirely. No names are read and no
                        // memberships are added for that row.
                        if (!strWildcard.Equals(string.Empty))
                        {
                            //Implementation of a case statement,if wildcard contains both '?' and '*' then case-1.
                            if (strWildcard.Contains("?") && strWildcard.Contains("*"))
                            {
                                // The combined test comes first, so the '?'-only and '*'-only
                                // branches below see only patterns with a single kind of wildcard
                                // character, or none.
                                iCase = 1;
                                iNoOfStar = 0;

                                // The split walks the pattern once. Inside the loop each word is
                                // added together with the star that ends it, so the list is always
                                // either empty or ends in "*". Only the first star can take the
                                // first branch. Every later star takes the else-if branch when a
                                // word is pending, and is dropped as a repeat when no word is
                                // pending.
                                for (int i = 0; i < strWildcard.Length; i++)
                                {
                                    if (strWildcard[i].Equals('*'))
                                    {
                                        // A '*' is added only if the previous entry is not already
                                        // "*". This keeps stars and words alternating, which the
                                        // index arithmetic below depends on.
                                        if (!(lstWildcardParts.Count > 0 && (lstWildcardParts[(lstWildcardParts.Count - 1)].Equals("*"))))
                                        {
                                            // A leading star has no word before it, so only "*" is
                                            // added. For "*a?" the list starts as ["*"], and the
                                            // word "a?" is flushed after the loop.
                                            if (!strWord.Equals(string.Empty))
                                            {
                                                lstWildcardParts.Add(strWord);
                                                strWord = string.Empty;
                                            }
                                            // Converting the char gives the one-character string
                                            // "*", which is how star entries are recognised by
                                            // every Equals("*") test below.
                                            lstWildcardParts.Add(Convert.ToString(strWildcard[i]));
                                            iNoOfStar += 1;
                                        }
                                        else if (!strWord.Equals(string.Empty))
                                        {
                                            // This branch runs for a star that follows a word
                                            // while the list already ends in "*". The word is
                                            // closed and a new star entry follows it, which keeps
                                            // the alternation. For "a*b?*" the second star adds
                                            // "b?" and then "*", giving ["a","*","b?","*"].
                                            lstWildcardParts.Add(strWord);
                                            strWord = string.Empty;
                                            lstWildcardParts.Add(Convert.ToString(strWildcard[i]));
                                            iNoOfStar += 1;
                                        }

                                    }
                                    else
                                    {
                                        // Any character other than '*', including '?', is kept in
                                        // the current word. A '?' is resolved later, during
                                        // matching, by the helper methods.
                                        strWord += strWildcard[i].ToString();
                                    }
                                    // Remembers the last character of the pattern, used for the
                                    // trailing-token check after the loop.
                                    strLastChar = Convert.ToString(strWildcard[i]);
                                }

                                // Flushes the literal text that follows the last star. A trailing
                                // star produces no extra entry, so the list then ends with "*".
                                if (!strWord.Trim().Equals(string.Empty))
                                {
                                    // For "a*b?" the loop ends with "b?" still in strWord, so the
                                    // final list is ["a","*","b?"] with iNoOfStar = 1.
                                    lstWildcardParts.Add(strWord);
                                }
                                else if (!strLastChar.Trim().Equals(string.Empty) && (!lstWildcardParts[(lstWildcardParts.Count - 1)].Equals("*")))
                                {
                                    lstWildcardParts.Add(strLastChar);
                                }
                            }//Implementation of a case statement,if wildcard contains only '?' before or after a string then case-2.
                            else if (strWildcard.Contains("?"))
                            {
                                // A '?'-only pattern needs no split, because case 2 compares the
                                // whole pattern with the whole name. lstWildcardParts stays empty
                                // and iNoOfStar stays 0.
                                iCase = 2;
                            }//Implementation of a case statement,if wildcard contains only '*' before or after a string then case-3.
                            else if (strWildcard.Contains("*"))
                            {
                                // This is the same split as in case 1, and the matching in case 3
                                // relies on the same alternation of words and stars. If one loop
                                // is changed, the other needs the same change.
                                iCase = 3;
                                iNoOfStar = 0;

                                // For "**ab*" the first star adds "*" and the second is dropped as
                                // a repeat. The third adds "ab" and then "*", giving
                                // ["*","ab","*"] with iNoOfStar = 2.
                                for (int i = 0; i < strWildcard.Length; i++)
                                {
                                    if (strWildcard[i].Equals('*'))
                                    {
                                        if (!(lstWildcardParts.Count > 0 && (lstWildcardParts[(lstWildcardParts.Count - 1)].Equals("*"))))
                                        {
                                            if (!strWord.Equals(string.Empty))
                                            {
                                                lstWildcardParts.Add(strWord);
                                                strWord = string.Empty;
                                            }
                                            lstWildcardParts.Add(Convert.ToString(strWildcard[i]));
                                            iNoOfStar += 1;
                                        }
                                        else if (!strWord.Equals(string.Empty))
                                        {
                                            lstWildcardParts.Add(strWord);
                                            strWord = string.Empty;
                                            lstWildcardParts.Add(Convert.ToString(strWildcard[i]));
                                            iNoOfStar += 1;
                                        }

                                    }
                                    else
                                    {
                                        strWord += strWildcard[i].ToString();
                                    }
                                    strLastChar = Convert.ToString(strWildcard[i]);
                                }

                                if (!strWord.Trim().Equals(string.Empty))
                                {
                                    // A pattern made only of stars leaves no word at this point,
                                    // so its list is just ["*"] and iNoOfStar is 1.
                                    lstWildcardParts.Add(strWord);
                                }
                                else if (!strLastChar.Trim().Equals(string.Empty) && (!lstWildcardParts[(lstWildcardParts.Count - 1)].Equals("*")))
                                {
                                    lstWildcardParts.Add(strLastChar);
                                }


                            }//if wildcard contains neither '*' nor '?' then case-2 
                            else
                            {
                                // Without any wildcard character, the case 2 loop matches the
                                // pattern as an exact, case-sensitive name of the same length.
                                iCase = 2;

                            }

							// Chooses the name source for the item type. For HostIPv4 and HostIPv6
							// the address column is matched, and HostName is also fetched because
							// memberships are stored by host name.
							if (drowWildcard["ItemType"].ToString() == "Feature")
							{
								// The ItemType tests are exact and case-sensitive string
								// comparisons. For example, "feature" or "Feature " selects none
								// of these branches.
								strQuery = "SELECT AppName AS ItemName FROM tblAppName";
							}
							else if (drowWildcard["ItemType"].ToString() == "Server")
							{
								// Each branch aliases its name column to ItemName, so the matching
								// loop reads a single column name whatever the source table is.
								strQuery = "SELECT ServerName AS ItemName FROM tblServerNames";
							}
							else if (drowWildcard["ItemType"].ToString() == "User")
							{
								// User names are read from tblUserDetails. Their memberships are
								// written further below to tblUserNameGroup by group id, not by
								// group name.
								strQuery = "SELECT UserName AS ItemName FROM tblUserDetails";
							}
							else if (drowWildcard["ItemType"].ToString() == "Host" || drowWildcard["ItemType"].ToString() == "HostIPv4" || drowWildcard["ItemType"].ToString() == "HostIPv6")
							{
								// This branch is entered only for the three exact type values, so
								// the column name spliced into the SQL text is HostName, HostIPv4
								// or HostIPv6.
								string strHostColumn = drowWildcard["ItemType"].ToString().Trim() == "Host" ? "HostName" : drowWildcard["ItemType"].ToString().Trim();
								if (drowWildcard["ItemType"].ToString() == "HostIPv4" || drowWildcard["ItemType"].ToString() == "HostIPv6")
								{
									// ItemName is the address column here and HostName is the
									// second column. The insert step reads drowItem["HostName"],
									// so this select must keep that column.
									strQuery = "SELECT " + strHostColumn + " AS ItemName,HostName FROM tblHostDetails";
								}
								else
								{
									strQuery = "SELECT " + strHostColumn + " AS ItemName FROM tblHostDetails";
								}
							}

                            // The names are read again for every pattern row, so a table is
                            // scanned once for each pattern of its type.
                            cmdQuery = db.GetSqlStringCommand(strQuery);
                            cmdQuery.CommandTimeout = 0;
                            foreach (DataRow drowItem in db.ExecuteDataSet(cmdQuery).Tables[0].Rows)
                            {
                                // The current name and the match flag are both cleared for each
                                // row, so a result left by the previous name cannot carry over to
                                // this one.
                                strItem = string.Empty;
                                bMatched = false;
                                // Names are trimmed before matching, so leading and trailing
                                // spaces never affect a match.
                                strItem = drowItem["ItemName"].ToString().Trim();

                                // iCase was fixed by the pattern split and is the same for every
                                // name of this pattern. Only the selected branch sets bMatched.
                                switch (iCase)
                                {
                                    #region "Case-1"

                                    //if wildcard contains both '*' and '?'
                                    case 1:

                                        // Only non-empty names are tested. A name that starts with
                                        // the raw pattern text is also skipped, because IndexOf
                                        // returns 0 for it.
                                        if (!(strItem != string.Empty && strItem.IndexOf(strWildcard, 0, System.StringComparison.CurrentCultureIgnoreCase) != 0 && lstWildcardParts.Count > 0 && strItem.Length >= 0))
                                        {

                                        }
                                        else
                                        {
                                            //case-1_1
                                            if (iNoOfStar == 1)
                                            {
                                                // With one star the pattern has one of three shapes:
                                                // "*suffix", "prefix*", or "prefix*suffix". Prefix
                                                // and suffix are compared against the same number of
                                                // characters at the start or end of the name. The
                                                // check is position-wise when the part contains '?',
                                                // and case-insensitive otherwise.
                                                if ((lstWildcardParts[0]).Equals("*"))
                                                {
                                                    // Only the suffix, the last entry, matters in this
                                                    // branch. For "*a?c" and the name "xyzabc", the last
                                                    // three characters "abc" are passed to
                                                    // StringCheckMethod together with "a?c", and they
                                                    // match. A name shorter than the suffix leaves
                                                    // bMatched false.
                                                    if (((lstWildcardParts[(lstWildcardParts.Count - 1)])).Contains('?'))
                                                    {
                                                        string strItemPart = string.Empty;
                                                        if (strItem.Length >= (lstWildcardParts[(lstWildcardParts.Count - 1)]).Length)
                                                        {
                                                            // The start index is the name length minus the
                                                            // suffix length, so the part taken is exactly as
                                                            // long as the suffix. StringCheckMethod needs this,
                                                            // because it indexes both strings at the same
                                                            // positions.
                                                            strItemPart = strItem.Substring(strItem.Length - (lstWildcardParts[(lstWildcardParts.Count - 1)]).Length, (lstWildcardParts[(lstWildcardParts.Count - 1)]).Length);
                                                            bMatched = StringCheckMethod(strItemPart, (lstWildcardParts[(lstWildcardParts.Count - 1)]));
                                                        }

                                                    }
                                                    else if (strItem.Length >= (lstWildcardParts[(lstWildcardParts.Count - 1)]).Length)
                                                    {
                                                            if (string.Compare(strItem.Substring(strItem.Length - (lstWildcardParts[(lstWildcardParts.Count - 1)]).Length, (lstWildcardParts[(lstWildcardParts.Count - 1)]).Length), (lstWildcardParts[(lstWildcardParts.Count - 1)]), true) == 0)
                                                            {
                                                                bMatched = true;
                                                            }
                                                    }
                                                }
                                                else if ((lstWildcardParts[(lstWildcardParts.Count - 1)]).Equals("*"))
                                                {
                                                    // For "prefix*", as many leading characters of the
                                                    // name as the prefix has are compared with it. For
                                                    // "a?c*" and "abcdef", the part "abc" is checked and
                                                    // matches.
                                                    if (((lstWildcardParts[0])).Contains('?'))
                                                    {
                                                        string strItemPart = string.Empty;
                                                        if (strItem.Length >= (lstWildcardParts[0]).Length)
                                                        {
                                                            strItemPart = strItem.Substring(0, (lstWildcardParts[0]).Length);
                                                            bMatched = StringCheckMethod(strItemPart, (lstWildcardParts[0]));
                                                        }

                                                    }
                                                    else if (strItem.Length >= (lstWildcardParts[0]).Length)
                                                    {
                                                            if (string.Compare(strItem.Substring(0, (lstWildcardParts[0]).Length), (lstWildcardParts[0]), true) == 0)
                                                            {
                                                                bMatched = true;
                                                            }
                                                    }

                                                }
                                                else
                                                {
                                                    // For "prefix*suffix" the prefix is tested first.
                                                    // Either part may or may not contain '?', so each
                                                    // part picks its own comparison: StringCheckMethod
                                                    // for a part with '?', string.Compare otherwise.
                                                    if (((lstWildcardParts[0])).Contains('?'))
                                                    {
                                                        string strItemPart = string.Empty;
                                                        if (strItem.Length >= (lstWildcardParts[0]).Length)
                                                        {
                                                            strItemPart = strItem.Substring(0, (lstWildcardParts[0]).Length);
                                                            bMatched = StringCheckMethod(strItemPart, (lstWildcardParts[0]));
                                                        }

                                                    }
                                                    else if (strItem.Length >= (lstWildcardParts[0]).Length)
                                                    {
                                                            // Literal parts are compared ignoring case under the
                                                            // current culture, while parts with '?' go through
                                                            // StringCheckMethod, which compares characters
                                                            // exactly. So "AB*c?" matches "abxcd", but "ab*C?"
                                                            // does not, because 'C' differs from 'c'.
                                                            if (string.Compare(strItem.Substring(0, (lstWildcardParts[0]).Length), (lstWildcardParts[0]), true) == 0)
                                                            {
                                                                bMatched = true;
                                                            }
                                                    }

                                                    // For "prefix*suffix", the suffix is checked only
                                                    // after the prefix has matched. bMatched is reset
                                                    // first so that only the suffix result counts.
                                                    if (bMatched)
                                                    {
                                                        bMatched = false;
                                                        if (((lstWildcardParts[(lstWildcardParts.Count - 1)])).Contains('?'))
                                                        {
                                                            string strItemPart = string.Empty;
                                                            if (strItem.Length >= (lstWildcardParts[(lstWildcardParts.Count - 1)]).Length)
                                                            {
                                                                strItemPart = strItem.Substring(strItem.Length - (lstWildcardParts[(lstWildcardParts.Count - 1)]).Length, (lstWildcardParts[(lstWildcardParts.Count - 1)]).Length);
                                                                bMatched = StringCheckMethod(strItemPart, (lstWildcardParts[(lstWildcardParts.Count - 1)]));
                                                            }

                                                        }
                                                        else if (strItem.Length >= (lstWildcardParts[(lstWildcardParts.Count - 1)]).Length)
                                                        {
                                                                // The suffix is measured from the end of the name
                                                                // independently of the prefix, so the two parts may
                                                                // overlap. "ab*b?" matches "abc": the prefix takes
                                                                // "ab", the suffix takes "bc", and both use the same
                                                                // "b".
                                                                if (string.Compare(strItem.Substring(strItem.Length - (lstWildcardParts[(lstWildcardParts.Count - 1)]).Length, (lstWildcardParts[(lstWildcardParts.Count - 1)]).Length), (lstWildcardParts[(lstWildcardParts.Count - 1)]), true) == 0)
                                                                {
                                                                    bMatched = true;
                                                                }
                                                        }
                                                    }


                                                }
                                            }//case-1_2
                                            else if (iNoOfStar == 2)
                                            {
                                                // With two stars the list has three entries. In
                                                // "*word*" the middle entry, index 1, may appear
                                                // anywhere in the name. Note that string.Contains
                                                // here is case-sensitive, while the prefix and
                                                // suffix comparisons ignore case.
                                                if (((lstWildcardParts[0])).Equals("*") && ((lstWildcardParts[(lstWildcardParts.Count - 1)])).Equals("*"))
                                                {
                                                    // The list here is ["*",word,"*"]. A word containing
                                                    // '?' is searched anywhere in the name through
                                                    // ContainStringCheckMethod, starting at position 0.
                                                    // For "*b?d*" and "abcde", the placement starting at
                                                    // index 1 ("bcd") matches.
                                                    if (((lstWildcardParts[1])).Contains('?'))
                                                    {
                                                        bMatched = ContainStringCheckMethod(strItem, (lstWildcardParts[1]), 0);
                                                    }
                                                    else if (strItem.Length >= (lstWildcardParts[1]).Length)
                                                    {
                                                        // The length test only skips a search that cannot
                                                        // succeed. A word longer than the name would fail
                                                        // Contains anyway.
                                                        if (strItem.Contains(lstWildcardParts[1]))
                                                        {
                                                            bMatched = true;
                                                        }
                                                    }
                                                }
                                                else if (((lstWildcardParts[0])).Equals("*") && !(lstWildcardParts[(lstWildcardParts.Count - 1)]).Equals("*"))
                                                {
                                                    // For "*middle*suffix" the middle word must occur
                                                    // somewhere and the suffix must end the name. The
                                                    // two checks are independent, so the middle can be
                                                    // found inside the suffix itself: "*b?*bc" matches
                                                    // "abc".
                                                    if (((lstWildcardParts[1])).Contains('?'))
                                                    {
                                                        bMatched = ContainStringCheckMethod(strItem, (lstWildcardParts[1]), 0);
                                                    }
                                                    else if (strItem.Length >= (lstWildcardParts[1]).Length)
                                                    {
                                                        if (strItem.Contains(lstWildcardParts[1]))
                                                        {
                                                            bMatched = true;
                                                        }
                                                    }

                                                    if (bMatched)
                                                    {
                                                        bMatched = false;
                                                        if (((lstWildcardParts[(lstWildcardParts.Count - 1)])).Contains('?'))
                                                        {
                                                            string strItemPart = string.Empty;
                                                            if (strItem.Length >= (lstWildcardParts[(lstWildcardParts.Count - 1)]).Length)
                                                            {
                                                                strItemPart = strItem.Substring(strItem.Length - (lstWildcardParts[(lstWildcardParts.Count - 1)]).Length, (lstWildcardParts[(lstWildcardParts.Count - 1)]).Length);
                                                                bMatched = StringCheckMethod(strItemPart, (lstWildcardParts[(lstWildcardParts.Count - 1)]));
                                                            }

                                                        }
                                                        else if (strItem.Length >= (lstWildcardParts[(lstWildcardParts.Count - 1)]).Length)
                                                        {
                                                                if (string.Compare(strItem.Substring(strItem.Length - (lstWildcardParts[(lstWildcardParts.Count - 1)]).Length, (lstWildcardParts[(lstWildcardParts.Count - 1)]).Length), (lstWildcardParts[(lstWildcardParts.Count - 1)]), true) == 0)
                                                                {
                                                                    bMatched = true;
                                                                }
                                                        }
                                                    }

                                                }
                                                else if (!(lstWildcardParts[0]).Equals("*"))
                                                {
                                                    // When the first entry is literal, the list is
                                                    // [prefix,"*",middle,"*"] or
                                                    // [prefix,"*",middle,"*",suffix]. The prefix is
                                                    // anchored at the start of the name and is checked
                                                    // before anything else.
                                                    if (((lstWildcardParts[0])).Contains('?'))
                                                    {
                                                        string strItemPart = string.Empty;
                                                        if (strItem.Length >= (lstWildcardParts[0]).Length)
                                                        {
                                                            strItemPart = strItem.Substring(0, (lstWildcardParts[0]).Length);
                                                            bMatched = StringCheckMethod(strItemPart, (lstWildcardParts[0]));
                                                        }

                                                    }
                                                    else if (strItem.Length >= (lstWildcardParts[0]).Length)
                                                    {
                                                            if (string.Compare(strItem.Substring(0, (lstWildcardParts[0]).Length), (lstWildcardParts[0]), true) == 0)
                                                            {
                                                                bMatched = true;
                                                            }
                                                    }

                                                    if (bMatched)
                                                    {
                                                        bMatched = false;
                                                        // For "prefix*middle*", index 2 is the middle word
                                                        // that must occur somewhere in the name.
                                                        if (((lstWildcardParts[2])).Contains('?'))
                                                        {
                                                            // The search for the middle word starts at position
                                                            // 0, not after the prefix, so the middle may overlap
                                                            // the prefix. "ab*b?*" matches "abc", where "b?" is
                                                            // found at "bc".
                                                            bMatched = ContainStringCheckMethod(strItem, (lstWildcardParts[2]), 0);
                                                        }
                                                        else if (strItem.Length >= (lstWildcardParts[2]).Length)
                                                        {
                                                            if (strItem.Contains(lstWildcardParts[2]))
                                                            {
                                                                bMatched = true;
                                                            }
                                                        }
                                                    }

                                                    // For "prefix*middle*suffix" the suffix, the last entry,
                                                    // must also end the name.
                                                    if (bMatched && !(lstWildcardParts[(lstWildcardParts.Count - 1)]).Equals("*"))
                                                    {
                                                        bMatched = false;
                                                        if (((lstWildcardParts[(lstWildcardParts.Count - 1)])).Contains('?'))
                                                        {
                                                            string strItemPart = string.Empty;
                                                            if (strItem.Length >= (lstWildcardParts[(lstWildcardParts.Count - 1)]).Length)
                                                            {
                                                                strItemPart = strItem.Substring(strItem.Length - (lstWildcardParts[(lstWildcardParts.Count - 1)]).Length, (lstWildcardParts[(lstWildcardParts.Count - 1)]).Length);
                                                                bMatched = StringCheckMethod(strItemPart, (lstWildcardParts[(lstWildcardParts.Count - 1)]));
                                                            }

                                                        }
                                                        else if (strItem.Length >= (lstWildcardParts[(lstWildcardParts.Count - 1)]).Length)
                                                        {
                                                                if (string.Compare(strItem.Substring(strItem.Length - (lstWildcardParts[(lstWildcardParts.Count - 1)]).Length, (lstWildcardParts[(lstWildcardParts.Count - 1)]).Length), (lstWildcardParts[(lstWildcardParts.Count - 1)]), true) == 0)
                                                                {
                                                                    bMatched = true;
                                                                }
                                                        }
                                                    }
                                                }
                                            }//case-1_3
                                            else if (iNoOfStar >= 3)
                                            {
                                                // With three or more stars, iFirstWord is set to the index
                                                // of the first word still to be searched with
                                                // Contains. Words then sit at every second index.
                                                // For example, in ["*","a","*","b","*"] iFirstWord is 1
                                                // and the words tested are "a" and "b". It stays -1
                                                // when a required prefix or suffix fails, and the
                                                // name is then rejected.
                                                int iFirstWord = -1;
                                                if (((lstWildcardParts[0])).Equals("*") && ((lstWildcardParts[(lstWildcardParts.Count - 1)])).Equals("*"))
                                                {
                                                    iFirstWord = 1;
                                                }
                                                else if (!((lstWildcardParts[0])).Equals("*") && !((lstWildcardParts[(lstWildcardParts.Count - 1)])).Equals("*"))
                                                {
                                                    // With literal entries at both ends, the prefix is
                                                    // checked here and the suffix only if the prefix
                                                    // passed. The inner-word scan starts only when both
                                                    // pass.
                                                    if (((lstWildcardParts[0])).Contains('?'))
                                                    {
                                                        string strItemPart = string.Empty;
                                                        if (strItem.Length >= (lstWildcardParts[0]).Length)
                                                        {
                                                            strItemPart = strItem.Substring(0, (lstWildcardParts[0]).Length);
                                                            bMatched = StringCheckMethod(strItemPart, (lstWildcardParts[0]));
                                                        }
                                                    }
                                                    else if (strItem.Length >= (lstWildcardParts[0]).Length)
                                                    {
                                                            if (string.Compare(strItem.Substring(0, (lstWildcardParts[0]).Length), (lstWildcardParts[0]), true) == 0)
                                                            {
                                                                bMatched = true;
                                                            }
                                                    }

                                                    if (bMatched)
                                                    {
                                                        // iFirstWord is set to -1 again so that it becomes 2
                                                        // only when the suffix also passes. If the suffix
                                                        // fails, the value stays -1, and the name is
                                                        // rejected below even though bMatched is still true
                                                        // from the prefix.
                                                        iFirstWord = -1;
                                                        if (((lstWildcardParts[(lstWildcardParts.Count - 1)])).Contains('?'))
                                                        {
                                                            string strItemPart = string.Empty;
                                                            if (strItem.Length >= (lstWildcardParts[(lstWildcardParts.Count - 1)]).Length)
                                                            {
                                                                strItemPart = strItem.Substring(strItem.Length - (lstWildcardParts[(lstWildcardParts.Count - 1)]).Length, (lstWildcardParts[(lstWildcardParts.Count - 1)]).Length);
                                                                if (StringCheckMethod(strItemPart, (lstWildcardParts[(lstWildcardParts.Count - 1)])))
                                                                {
                                                                    // Both ends are anchored, so the scan starts at
                                                                    // index 2, the first inner word. The loop also
                                                                    // re-tests the suffix entry with Contains, which the
                                                                    // earlier check already satisfies.
                                                                    iFirstWord = 2;
                                                                }
                                                            }
                                                        }
                                                        else if (strItem.Length >= (lstWildcardParts[(lstWildcardParts.Count - 1)]).Length)
                                                        {
                                                                if (string.Compare(strItem.Substring(strItem.Length - (lstWildcardParts[(lstWildcardParts.Count - 1)]).Length, (lstWildcardParts[(lstWildcardParts.Count - 1)]).Length), (lstWildcardParts[(lstWildcardParts.Count - 1)]), true) == 0)
                                                                {
                                                                    iFirstWord = 2;
                                                                }
                                                        }
                                                    }
                                                }
                                                else if (((lstWildcardParts[0])).Equals("*") && !((lstWildcardParts[(lstWildcardParts.Count - 1)])).Equals("*"))
                                                {
                                                    // For "*...*suffix" only the end of the name is
                                                    // anchored. The scan then starts at index 1, the
                                                    // first word after the leading star, and it reaches
                                                    // the suffix entry as well.
                                                    if (((lstWildcardParts[(lstWildcardParts.Count - 1)])).Contains('?'))
                                                    {
                                                        string strItemPart = string.Empty;
                                                        if (strItem.Length >= (lstWildcardParts[(lstWildcardParts.Count - 1)]).Length)
                                                        {
                                                            strItemPart = strItem.Substring(strItem.Length - (lstWildcardParts[(lstWildcardParts.Count - 1)]).Length, (lstWildcardParts[(lstWildcardParts.Count - 1)]).Length);
                                                            if (StringCheckMethod(strItemPart, (lstWildcardParts[(lstWildcardParts.Count - 1)])))
                                                            {
                                                                iFirstWord = 1;
                                                            }
                                                        }
                                                    }
                                                    else if (strItem.Length >= (lstWildcardParts[(lstWildcardParts.Count - 1)]).Length)
                                                    {
                                                            if (string.Compare(strItem.Substring(strItem.Length - (lstWildcardParts[(lstWildcardParts.Count - 1)]).Length, (lstWildcardParts[(lstWildcardParts.Count - 1)]).Length), (lstWildcardParts[(lstWildcardParts.Count - 1)]), true) == 0)
                                                            {
                                                                iFirstWord = 1;
                                                            }
                                                    }
                                                }
                                                else if (!((lstWildcardParts[0])).Equals("*") && ((lstWildcardParts[(lstWildcardParts.Count - 1)])).Equals("*"))
                                                {
                                                    if (((lstWildcardParts[0])).Contains('?'))
                                                    {
                                                        string strItemPart = string.Empty;
                                                        if (strItem.Length >= (lstWildcardParts[0]).Length)
                                                        {
                                                            strItemPart = strItem.Substring(0, (lstWildcardParts[0]).Length);
                                                            if (StringCheckMethod(strItemPart, (lstWildcardParts[0])))
                                                            {
                                                                // For "prefix*...*" the scan starts at index 0. The
                                                                // prefix already checked at the start is therefore
                                                                // searched again anywhere in the name, and that
                                                                // search succeeds.
                                                                iFirstWord = 0;
                                                            }
                                                        }
                                                    }
                                                    else if (strItem.Length >= (lstWildcardParts[0]).Length)
                                                    {
                                                            if (string.Compare(strItem.Substring(0, (lstWildcardParts[0]).Length), (lstWildcardParts[0]), true) == 0)
                                                            {
                                                                iFirstWord = 0;
                                                            }
                                                    }
                                                }

                                                if (iFirstWord >= 0)
                                                {
                                                    // Every word only has to occur somewhere in the
                                                    // name. Their order and overlap are not checked, so
                                                    // "*b*a*" also matches a name like "ab".
                                                    for (int i = iFirstWord; i <= ((lstWildcardParts.Count - 1)); i += 2)
                                                    {
                                                        if (((lstWildcardParts[i]).Contains('?')))
                                                        {
                                                            // A '?' word rejects the name as soon as
                                                            // ContainStringCheckMethod finds no placement for
                                                            // it. A word made only of '?' never finds one,
                                                            // because that method needs a literal character to
                                                            // anchor on.
                                                            bMatched = ContainStringCheckMethod(strItem, (lstWildcardParts[i]), 0);
                                                            if (!bMatched) break;
                                                        }
                                                        else if (strItem.Contains(lstWildcardParts[i]))
                                                        {
                                                            // A literal word is searched with string.Contains,
                                                            // which is ordinal and case-sensitive, unlike the
                                                            // prefix and suffix checks, which ignore case.
                                                            bMatched = true;
                                                        }
                                                        else
                                                        {
                                                            bMatched = false;
                                                            break;
                                                        }

                                                    }

                                                }
                                                else
                                                {
                                                    // This line runs when an anchored end failed. It
                                                    // also clears a true value left by the prefix check
                                                    // in the branch where both ends are anchored.
                                                    bMatched = false;
                                                }



                                            }
                                        }
                                        break;
                                    #endregion

                                    #region "Case-2"
                                    //if wildcard contains only '?' or no wildcard character
                                    case 2:

                                        // Pattern and name must be the same length. Each '?'
                                        // accepts any character, and every other character must be
                                        // equal under a case-sensitive comparison. An empty name
                                        // never matches.
                                        if (!((!strItem.Equals(string.Empty)) && (strItem.Length >= 0)))
                                        {

                                        }
                                        else
                                        {

                                            // The lengths must agree, because each '?' stands for
                                            // exactly one character. For "a?c", the names "abc"
                                            // and "aXc" match, while "ac" and "abcd" do not. A
                                            // length mismatch leaves bMatched false.
                                            if ((strItem.Length).Equals(strWildcard.Length))
                                            {
                                                for (int i = 0; i < strItem.Length; i++)
                                                {
                                                    // A later '?' position sets true again only after
                                                    // earlier positions have passed, because a mismatch
                                                    // breaks out of the loop immediately.
                                                    if (((strWildcard[i]).Equals('?') || ((strItem[i]).Equals(strWildcard[i]))))
                                                    {
                                                        bMatched = true;
                                                    }
                                                    else if (!((strWildcard[i]).Equals('?')))
                                                    {
                                                        bMatched = false;
                                                        break;
                                                    }
                                                }
                                            }
                                        }
                                        break;
                                    #endregion

                                    #region "Case-3"
                                    //if wildcard contains only '*'
                                    case 3:

                                        // Unlike case 1, there is no IndexOf test against the raw
                                        // pattern here, so a name that begins with the pattern
                                        // text is not skipped. An empty name still never matches.
                                        if (!(strItem != string.Empty && lstWildcardParts.Count > 0 && strItem.Length >= 0))
                                        {

                                        }
                                        else
                                        {
                                            //case-3_1
                                            if (iNoOfStar == 1)
                                            {
                                                if ((lstWildcardParts[0]).Equals("*"))
                                                {
                                                    // Case-insensitive suffix match for "*suffix". The
                                                    // length guard comes first so that Substring never
                                                    // gets a negative start. A pattern of stars alone
                                                    // leaves just "*" in the list and matches every name.
                                                    if (lstWildcardParts.Count == 1 || ((strItem.Length >= (lstWildcardParts[(lstWildcardParts.Count - 1)]).Length) && (string.Compare(strItem.Substring(strItem.Length - (lstWildcardParts[(lstWildcardParts.Count - 1)]).Length, (lstWildcardParts[(lstWildcardParts.Count - 1)]).Length), (lstWildcardParts[(lstWildcardParts.Count - 1)]), true) == 0)))
                                                    {
                                                        bMatched = true;
                                                    }

                                                }
                                                else if ((lstWildcardParts[(lstWildcardParts.Count - 1)]).Equals("*"))
                                                {
                                                    // For "prefix*" the name must begin with the prefix,
                                                    // ignoring case. "Srv*" matches "srv01" and "SRV",
                                                    // but not "sr", which is shorter than the prefix.
                                                    if (strItem.Length >= (lstWildcardParts[0]).Length && (string.Compare(strItem.Substring(0, (lstWildcardParts[0]).Length), (lstWildcardParts[0]), true) == 0))
                                                    {
                                                        bMatched = true;
                                                    }
                                                }
                                                else
                                                {
                                                    // For "prefix*suffix" the prefix and suffix may
                                                    // overlap. For example, the pattern "ab*bc" matches
                                                    // the name "abc".
                                                    if ((strItem.Length >= (lstWildcardParts[0]).Length) && (strItem.Length >= (lstWildcardParts[(lstWildcardParts.Count - 1)]).Length) && (string.Compare(strItem.Substring(0, (lstWildcardParts[0]).Length), (lstWildcardParts[0]), true) == 0) && string.Compare(strItem.Substring(strItem.Length - (lstWildcardParts[(lstWildcardParts.Count - 1)]).Length, (lstWildcardParts[(lstWildcardParts.Count - 1)]).Length), (lstWildcardParts[(lstWildcardParts.Count - 1)]), true) == 0)
                                                    {
                                                        bMatched = true;
                                                    }
                                                }
                                            }//case-3_2
                                            else if (iNoOfStar == 2)
                                            {
                                                // The list is ["*",word,"*"], and the word may sit
                                                // anywhere in the name. Contains is case-sensitive,
                                                // so "*db*" matches "proddb1" but not "PRODDB1".
                                                if ((lstWildcardParts[0]).Equals("*") && ((lstWildcardParts[(lstWildcardParts.Count - 1)])).Equals("*"))
                                                {
                                                    if (strItem.Length >= (lstWildcardParts[1]).Length && strItem.Contains((lstWildcardParts[1])))
                                                    {
                                                        bMatched = true;
                                                    }
                                                }
                                                else if ((lstWildcardParts[0]).Equals("*") && !((lstWildcardParts[(lstWildcardParts.Count - 1)])).Equals("*"))
                                                {

                                                    // For "*middle*suffix" the suffix comparison ignores
                                                    // case while the middle-word search does not.
                                                    // "*x*Log" matches "axbLOG": "x" occurs in the name,
                                                    // and "LOG" equals "Log" when case is ignored.
                                                    if (((strItem.Length >= (lstWildcardParts[1]).Length) && (strItem.Length >= (lstWildcardParts[(lstWildcardParts.Count - 1)]).Length) && strItem.Contains((lstWildcardParts[1])) && string.Compare(strItem.Substring(strItem.Length - (lstWildcardParts[(lstWildcardParts.Count - 1)]).Length, (lstWildcardParts[(lstWildcardParts.Count - 1)]).Length), (lstWildcardParts[(lstWildcardParts.Count - 1)]), true) == 0))
                                                    {
                                                        bMatched = true;
                                                    }
                                                }
                                                else if (!(lstWildcardParts[0]).Equals("*") && (lstWildcardParts[(lstWildcardParts.Count - 1)]).Equals("*"))
                                                {
                                                    // For "prefix*middle*" the middle word, at index 2,
                                                    // is searched in the whole name, including the part
                                                    // already matched by the prefix. So "ab*b*" matches
                                                    // "abc".
                                                    if ((strItem.Length >= (lstWildcardParts[0]).Length) && (strItem.Length >= (lstWildcardParts[2]).Length) && (string.Compare(strItem.Substring(0, (lstWildcardParts[0]).Length), (lstWildcardParts[0]), true) == 0) && (strItem.Contains((lstWildcardParts[2]))))
                                                    {
                                                        bMatched = true;
                                                    }
                                                }
                                                else
                                                {
                                                    // "prefix*middle*suffix": both ends and the middle word.
                                                    if ((strItem.Length >= (lstWildcardParts[0]).Length) && (strItem.Length >= (lstWildcardParts[(lstWildcardParts.Count - 1)]).Length) && (string.Compare(strItem.Substring(0, (lstWildcardParts[0]).Length), (lstWildcardParts[0]), true) == 0) && (string.Compare(strItem.Substring(strItem.Length - (lstWildcardParts[(lstWildcardParts.Count - 1)]).Length, (lstWildcardParts[(lstWildcardParts.Count - 1)]).Length), (lstWildcardParts[(lstWildcardParts.Count - 1)]), true) == 0) && (strItem.Contains((lstWildcardParts[2]))))
                                                    {
                                                        bMatched = true;
                                                    }
                                                }
                                            }
                                            else if (iNoOfStar >= 3)
                                            {
                                                // This uses the same anchoring scheme as case 1, but
                                                // every part is literal. Anchored ends are compared
                                                // ignoring case, and inner words are searched
                                                // case-sensitively.
                                                int iFirstWord = -1;
                                                if (((lstWildcardParts[0])).Equals("*") && ((lstWildcardParts[(lstWildcardParts.Count - 1)])).Equals("*"))
                                                {
                                                    iFirstWord = 1;
                                                }
                                                else if (!((lstWildcardParts[0])).Equals("*") && !((lstWildcardParts[(lstWildcardParts.Count - 1)])).Equals("*"))
                                                {
                                                    // With both ends anchored, for "a*b*c*d", whose list
                                                    // is ["a","*","b","*","c","*","d"], the name must
                                                    // start with "a" and end with "d". The words from
                                                    // index 2, which are "b", "c" and then "d" again,
                                                    // must each occur somewhere in the name.
                                                    if ((strItem.Length >= (lstWildcardParts[0]).Length) && (strItem.Length >= (lstWildcardParts[(lstWildcardParts.Count - 1)]).Length) && (string.Compare(strItem.Substring(0, (lstWildcardParts[0]).Length), (lstWildcardParts[0]), true) == 0) && string.Compare(strItem.Substring(strItem.Length - (lstWildcardParts[(lstWildcardParts.Count - 1)]).Length, (lstWildcardParts[(lstWildcardParts.Count - 1)]).Length), (lstWildcardParts[(lstWildcardParts.Count - 1)]), true) == 0)
                                                    {
                                                        iFirstWord = 2;
                                                    }
                                                }
                                                else if (((lstWildcardParts[0])).Equals("*") && !((lstWildcardParts[(lstWildcardParts.Count - 1)])).Equals("*"))
                                                {
                                                    if ((strItem.Length >= (lstWildcardParts[(lstWildcardParts.Count - 1)]).Length) && (string.Compare(strItem.Substring(strItem.Length - (lstWildcardParts[(lstWildcardParts.Count - 1)]).Length, (lstWildcardParts[(lstWildcardParts.Count - 1)]).Length), (lstWildcardParts[(lstWildcardParts.Count - 1)]), true) == 0))
                                                    {
                                                        // Only the end is anchored here. The scan from index
                                                        // 1 covers every word, including the suffix.
                                                        iFirstWord = 1;
                                                    }
                                                }
                                                else if (!((lstWildcardParts[0])).Equals("*") && ((lstWildcardParts[(lstWildcardParts.Count - 1)])).Equals("*"))
                                                {
                                                    if ((strItem.Length >= (lstWildcardParts[0]).Length) && (string.Compare(strItem.Substring(0, (lstWildcardParts[0]).Length), (lstWildcardParts[0]), true) == 0))
                                                    {
                                                        // Only the start is anchored here. The scan from
                                                        // index 0 searches the prefix again anywhere in the
                                                        // name, along with the inner words.
                                                        iFirstWord = 0;
                                                    }
                                                }

                                                if (iFirstWord >= 0)
                                                {
                                                    for (int i = iFirstWord; i <= ((lstWildcardParts.Count - 1)); i += 2)
                                                    {

                                                        // A word longer than the name cannot occur in it, so
                                                        // it fails the name like a word that is not found.
                                                        if ((strItem.Length >= (lstWildcardParts[i]).Length))
                                                        {
                                                            // For "*ab*cd*ef*" and the name "xxefcdab", each
                                                            // word occurs, so the name matches even though the
                                                            // words appear in reverse order.
                                                            if ((strItem.Contains(lstWildcardParts[i])))
                                                            {
                                                                bMatched = true;
                                                            }
                                                            else
                                                            {
                                                                bMatched = false;
                                                                break;
                                                            }

                                                        }
                                                        else
                                                        {
                                                            bMatched = false;
                                                            break;
                                                        }

                                                    }

                                                }
                                                else
                                                {
                                                    // A failed anchored end rejects the name without
                                                    // running the word scan.
                                                    bMatched = false;
                                                }
                                            }
                                        }
                                        break;
                                    #endregion



                                }


                                //End Switch

                                //External User DataInsertion
                                if (bMatched)
                                {
									// strCountQuery holds the existence-count query, while
									// strQuery, the field, holds the insert that runs when
									// the count is zero. An empty strCountQuery means there is
									// nothing to insert.
									string strCountQuery = string.Empty;
									// The Feature and Server junction tables store the group name
									// itself, so their count and insert need no id lookup. Both
									// queries take the name and the group as parameters.
									if (drowWildcard["ItemType"].ToString() == "Feature")
									{
										strCountQuery = "SELECT COUNT(AppName) FROM tblAppGroupsJunction WHERE AppName=@ItemName AND AppGroupName=@ItemGroup";
										strQuery = "INSERT INTO tblAppGroupsJunction (AppName,AppGroupName) VALUES(@ItemName,@ItemGroup)";
									}
									else if (drowWildcard["ItemType"].ToString() == "Server")
									{
										strCountQuery = "SELECT COUNT(ServerName) FROM tblServerGroupsJunction WHERE ServerName=@ItemName AND ServerGroupName=@ItemGroup";
										strQuery = "INSERT INTO tblServerGroupsJunction (ServerName,ServerGroupName) VALUES(@ItemName,@ItemGroup)";
									}
									else if (drowWildcard["ItemType"].ToString() == "User")
									{
										// The group id is looked up by name for every matched
										// user, so a pattern that matches many users repeats the
										// same query many times.
										cmdQuery = db.GetSqlStringCommand("SELECT GroupId FROM tblGroups WHERE GroupName=@ItemGroup");
										cmdQuery.CommandTimeout = 0;
										// The group name is taken from the pattern row without
										// trimming, so it must equal tblGroups.GroupName as
										// stored, subject to the database's own collation.
										db.AddInParameter(cmdQuery, "@ItemGroup", DbType.String, drowWildcard["ItemGroup"].ToString());
										// ExecuteScalar returns the first column of the first row,
										// or null when no row has that group name.
										object objGroupId = db.ExecuteScalar(cmdQuery);
										// The group id is cast to int, which assumes the id column
										// is an integer. A missing group, a NULL id or an id of 0
										// means no membership is written. The id is built into the
										// SQL text, while the names are passed as parameters.
										if (objGroupId != null && !objGroupId.Equals(DBNull.Value) && !objGroupId.Equals(0))
										{
											strCountQuery = "SELECT COUNT(UserName) FROM tblUserNameGroup WHERE UserName=@ItemName AND GroupId=" + (int)objGroupId;
											strQuery = "INSERT INTO tblUserNameGroup (UserName,GroupId) VALUES(@ItemName," + (int)objGroupId + ")";
										}
										else
										{
											strCountQuery = string.Empty;
										}
									}
									else if (drowWildcard["ItemType"].ToString() == "Host" || drowWildcard["ItemType"].ToString() == "HostIPv4" || drowWildcard["ItemType"].ToString() == "HostIPv6")
									{
										// The host group id is looked up before the item is
										// swapped to the host name. As in the user branch, this
										// lookup runs once for every matched name.
										cmdQuery = db.GetSqlStringCommand("SELECT HostGroupId FROM tblHostGroups WHERE HostGroupName=@ItemGroup");
										cmdQuery.CommandTimeout = 0;
										db.AddInParameter(cmdQuery, "@ItemGroup", DbType.String, drowWildcard["ItemGroup"].ToString());
										object objHostGroupId = db.ExecuteScalar(cmdQuery);
										if (drowWildcard["ItemType"].ToString() == "HostIPv4" || drowWildcard["ItemType"].ToString() == "HostIPv6")
										{
											// IP-based host patterns store the membership by host
											// name, so the matched address is replaced with the
											// row's HostName. If the host name is empty, no insert
											// is made.
											strItem = drowItem["HostName"].ToString().Trim();
										}
										// A matched name is never empty, so for the plain Host
										// type this test always passes. It matters for the IP
										// types, where strItem now holds the host name from the
										// row.
										if (!String.IsNullOrEmpty(strItem))
										{
											if (objHostGroupId != null && !objHostGroupId.Equals(DBNull.Value) && !objHostGroupId.Equals(0))
											{
												// Unboxing with (int) needs the boxed id to be
												// exactly an Int32. An id of another numeric type
												// throws InvalidCastException here, and that
												// exception leaves the method through the rethrowing
												// catches.
												strCountQuery = "SELECT COUNT(HostName) FROM tblUserNameHostGroup WHERE HostName=@ItemName AND HostGroupId=" + (int)objHostGroupId;
												strQuery = "INSERT INTO tblUserNameHostGroup (HostName,HostGroupId) VALUES(@ItemName," + (int)objHostGroupId + ")";
											}
											else
											{
												strCountQuery = string.Empty;
											}
										}
										else
										{
											strCountQuery = string.Empty;
										}
									}
									// The Feature and Server branches always set strCountQuery.
									// The User and Host branches leave it empty when the group is
									// missing or the host name is empty, and then both the count
									// and the insert are skipped.
									if (strCountQuery != string.Empty)
									{
										cmdQuery = db.GetSqlStringCommand(strCountQuery);
										cmdQuery.CommandTimeout = 0;
										// strItem is the trimmed matched name, or the trimmed host
										// name for the IP types, so the stored value has no outer
										// spaces.
										db.AddInParameter(cmdQuery, "@ItemName", DbType.String, strItem);
										// @ItemGroup is also supplied to queries that do not
										// reference it. Both the count and the insert receive the
										// same parameter set.
										db.AddInParameter(cmdQuery, "@ItemGroup", DbType.String, drowWildcard["ItemGroup"].ToString());
										// Equals(0) is true only when the count arrives as a boxed
										// Int32 zero. A count of another numeric type compares as
										// unequal to it, so no insert would follow.
										object objCount = db.ExecuteScalar(cmdQuery);
										// The row is inserted only when the count is 0 or NULL.
										// This keeps repeated runs idempotent for each name and
										// group pair.
										if (objCount.Equals(DBNull.Value) || objCount.Equals(0))
										{
											// The insert text comes from strQuery, which the type
											// branch above set for this name. A new command object
											// is created, so both parameters have to be added
											// again.
											cmdQuery = db.GetSqlStringCommand(strQuery);
											cmdQuery.CommandTimeout = 0;
											db.AddInParameter(cmdQuery, "@ItemName", DbType.String, strItem);
											db.AddInParameter(cmdQuery, "@ItemGroup", DbType.String, drowWildcard["ItemGroup"].ToString());
											// Each membership is written by its own
											// ExecuteNonQuery call as soon as the name is matched,
											// before the next name is tested. Later names of the
											// same pattern therefore see it when they are counted.
											db.ExecuteNonQuery(cmdQuery);
										}
										else
										{
											// strQuery is cleared when the membership already
											// exists. It is assigned again before its next use, at
											// the next pattern's name select or at the next
											// match's insert.
											strQuery = string.Empty;
										}
									}
                                }
                            }
                        }
                    }
                }
            }
            catch (ArgumentOutOfRangeException aorException)
            {
                throw aorException;
            }
            catch (SystemException sysException)
            {
                throw sysException;
            }
            catch (Exception ex)
            {
                throw ex;
            }

            DebugLog("GroupAdminWildcardProcess ended");

        }
        #endregion


        #region "StringCheckMethod"
        /// <summary>
        /// Compares two strings position by position, with '?' in strPatternWord matching any
        /// character. It expects strPatternWord to be at least as long as strText. It returns
        /// false for an empty strText and on the first case-sensitive mismatch. For example,
        /// ("abc","a?c") returns true.
        /// </summary>
        private bool StringCheckMethod(string strText, string strPatternWord)
        {
            bool bReturn = false;
            //Checking the User value with the wildcard
            for (int i = 0; i < strText.Length; i++)
            {
                // char.Equals compares characters exactly, so literal positions are case-sensitive
                // here, although the callers' plain-text branches ignore case. For ("abd","a?c")
                // the third position fails, and the loop stops with false.
                if (!((strPatternWord[i]).Equals('?')))
                {
                    if (((strText[i]).Equals(strPatternWord[i])))
                    {
                        bReturn = true;
                    }
                    else if (!((strPatternWord[i]).Equals('?')))
                    {
                        bReturn = false;
                        break;
                    }
                }
                else if (((strPatternWord[i]).Equals('?')))
                {
                    // A '?' position sets the result to true without looking at the text
                    // character. For ("abc","a?c") positions 0 and 2 match, position 1 is skipped,
                    // and true is returned.
                    bReturn = true;
                }


            }
            return bReturn;
        }
        #endregion

        #region "ContainStringCheckMethod"
        /// <summary>
        /// Tests whether strPatternWord, which may contain '?', occurs anywhere in strText at or
        /// after iStartPos. It finds the first literal character of the pattern, tries a positional
        /// match of the pattern placed so that this character falls there, and on failure retries
        /// one position further on. Any exception, including an out-of-range index, results in
        /// false.
        /// </summary>
        private bool ContainStringCheckMethod(string strText, string strPatternWord, int iStartPos)
        {
            try
            {
                bool bReturn = false;
                //Checking the User value with the wildcard
                int iPatternPos = 0;
                // iTextPos is the search cursor. It begins at iStartPos, and each recursive call
                // moves iStartPos one place past the start of the previous attempt.
                int iTextPos = iStartPos;

                // A pattern longer than the text can never fit, so the method returns false
                // without scanning.
                if (!(strText.Length >= strPatternWord.Length))
                {

                }
                else
                {
                    // The outer loop looks for the first non-'?' character of the pattern,
                    // skipping leading '?' positions. A pattern made only of '?' never sets
                    // bReturn, and the method returns false for it.
                    for (iPatternPos = 0; iPatternPos < strPatternWord.Length; iPatternPos++)
                    {

                        if (!(((strPatternWord[iPatternPos]).Equals('?'))))
                        {
                            // The scan starts iPatternPos places after iStartPos, because that
                            // many '?' characters have to fit before the literal. This initializer
                            // runs at most once per call, because the outer loop ends right after
                            // the first literal character is handled.
                            for (iTextPos += iPatternPos; iTextPos < strText.Length; iTextPos++)
                            {
                                if ((strText[iTextPos]).Equals(strPatternWord[iPatternPos]))
                                {
                                    bReturn = true;
                                    break;
                                }
                            }

                            // If the literal character does not occur anywhere after the cursor,
                            // no placement exists, and the method returns false.
                            if (!bReturn)
                            {
                                break;
                            }
                        }

                        if (bReturn)
                        {
                            break;
                        }
                    }


                    if (bReturn)
                    {
                        // The tail starts where the pattern's first character, a '?' or the
                        // literal one, falls. It must be at least as long as the pattern before a
                        // match is attempted.
                        iTextPos -= iPatternPos;
                        // For ("zabc","?bc",0) the literal "b" is found at index 2 with
                        // iPatternPos 1, so the tail starts at index 1. InternalStringCheckMethod
                        // then receives ("abc","?bc"), which matches.
                        if (strText.Substring(iTextPos, strText.Length - iTextPos).Length >= strPatternWord.Length)
                        {
                            // InternalStringCheckMethod tests only the start of the tail against
                            // the pattern and ignores any characters after it. This is what turns
                            // the positional check into an anywhere-in-the-text search.
                            bReturn = InternalStringCheckMethod(strText.Substring(iTextPos, strText.Length - iTextPos), strPatternWord);
                            if (!bReturn)
                            {
                                // When the placement fails, the search restarts one position after
                                // the failed start. For ("axabc","a?c",0) the attempt at 0 fails
                                // because "axa" ends in 'a'. The call from position 1 then finds
                                // 'a' at 2 and matches "abc".
                                if (iTextPos < strText.Length && ((strText.Length - iTextPos) >= strPatternWord.Length))
                                {
                                    // The recursion advances the start by one. Its depth therefore
                                    // grows with the length of the name.
                                    bReturn = ContainStringCheckMethod(strText, strPatternWord, ++iTextPos);
                                }
                            }
                        }
                        else
                        {
                            bReturn = false;
                        }
                    }


                }

                return bReturn;

            }
            catch
            {
                return false;
            }
        }

        #endregion

        #region "InternalStringCheckMethod"
        /// <summary>
        /// A prefix match of strPatternWord against strText where '?' matches any character. The
        /// result is true only if at least one literal character matched and none differed, so a
        /// pattern made entirely of '?' returns false.
        /// </summary>
        private bool InternalStringCheckMethod(string strText, string strPatternWord)
        {
            bool bReturn = false;
            //Checking the User value with the wildcard
            int iPatternPos = 0;
            // A text shorter than the pattern gives false without any comparison. Callers pass the
            // whole remaining tail, so only its first strPatternWord.Length characters are read.
            if ((strText.Length >= strPatternWord.Length))
            {

                for (iPatternPos = 0; iPatternPos < strPatternWord.Length; iPatternPos++)
                {
                    // Only literal positions change bReturn. For ("bcde","b?d") it is set at 'b',
                    // the '?' is skipped, 'd' confirms it, and the method returns true.
                    if (!((strPatternWord[iPatternPos]).Equals('?')))
                    {
                        if (((strText[iPatternPos]).Equals(strPatternWord[iPatternPos])))
                        {
                            bReturn = true;
                        }
                        else if (!((strPatternWord[iPatternPos]).Equals('?')))
                        {
                            // The first literal mismatch ends the loop with false, even if earlier
                            // literal characters matched.
                            bReturn = false;
                            break;
                        }
                    }
                }

            }

            return bReturn;
        }
        #endregion




    }
}
