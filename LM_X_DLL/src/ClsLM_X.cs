/*
 * Reads an XML license usage report and turns it into a DataSet of two tables: one row per feature
 * with its used and total license counts, and one row per user holding that feature. Before
 * parsing, the input is copied to a hidden "Temp_" file in the current directory. There, lines are
 * filtered and any opening tag with no later matching close is rewritten as self-closing, so the
 * loosely formed report can load as XML. GetData then walks each FEATURE under a LICENSE_PATH and
 * gathers its attributes and users into FeatureCollection and UserCollection objects. It finally
 * copies them into the tables built by the two table factory methods, whose column names must
 * match the ones GetData writes.
 */
using System;
using System.Text;
using System.Data;
using System.Xml;
using System.IO;
using System.Collections.Generic;

namespace LM_X_DLL
{
    public class ClsLM_X
    {
        #region "public Methods"

        /// <summary>
        /// Holds one FEATURE element's attributes plus, in UserInfo, one entry per user node found
        /// under it. Values are the raw attribute strings, null where the attribute is absent.
        /// UserInfo stays null when the feature has no child nodes.
        /// </summary>
        public class FeatureCollection
        {
            public string FeatureName { get; set; }
            public string UsedLic { get; set; }
            public string TotalLic { get; set; }
            public string HostName { get; set; }
            public List<UserCollection> UserInfo { get; set; }
        }

        /// <summary>
        /// Holds one user node's attributes as raw strings; each property stays null when the node
        /// lacks that attribute.
        /// </summary>
        public class UserCollection
        {
            public string UserName { get; set; }
            public string UserHost { get; set; }
            public string UserIP { get; set; }
            public string UsedLic { get; set; }
            public string LoginTime { get; set; }
            public string CheckOutTime { get; set; }
            public string BorrowExpireTime { get; set; }
        }

        /// <summary>
        /// The first table holds one row per FEATURE and the second one row per user under a
        /// feature. Both tables are added without names, so they are reached by position. A blank
        /// path skips all parsing and returns a DataSet with no tables, while a null path throws at
        /// Trim and is rethrown.
        /// </summary>
        public DataSet GetData(string FilePath)
        {
            try
            {
                FeatureCollection feature = new FeatureCollection();
                UserCollection user = new UserCollection();
                List<FeatureCollection> features = new List<FeatureCollection>();
                DataSet DS = new DataSet();
                DataTable DTOutPut1 = null;
                DataTable DTOutPut2 = null;

                string HostName = string.Empty;
                
                if (!FilePath.Trim().Equals(string.Empty))
                {
                    //Validate XML file format and tags of XML file
                    FilePath = XMLFileErrorCorection(FilePath);
                    
                    //XML file load
                    XmlDocument xmlDoc = new XmlDocument();
                    // With no resolver, Load does not fetch external DTDs or entities that the
                    // file refers to.
                    xmlDoc.XmlResolver = null;
                    DTOutPut1 = GetDataTableForOutPut1();
                    DTOutPut2 = GetDataTableForOutPut2();
                    // Loads the repaired temp copy returned above, not the file the caller passed.
                    xmlDoc.Load(FilePath);
                    
                    //XML file root
                    XmlNode licensePathNode = xmlDoc.SelectSingleNode("LM-X//LICENSE_PATH");
                    // The first LICENSE_PATH found must have a HOST attribute, else this throws.
                    // Each feature's rows take the host of its own LICENSE_PATH, read below.
                    if(null != licensePathNode)
                    {
                        HostName = licensePathNode.Attributes["HOST"].Value;
                    }
                    // The "//" steps match FEATURE elements at any depth below any LICENSE_PATH,
                    // so features from several license paths are all collected, in document order.
                    foreach (XmlNode featureNode in xmlDoc.SelectNodes("LM-X//LICENSE_PATH//FEATURE"))
                    {
                        feature = new FeatureCollection();
                        if (null != featureNode.Attributes)
                        {
                            if (null != featureNode.Attributes["NAME"])
                                feature.FeatureName = featureNode.Attributes["NAME"].Value;
                            if (null != featureNode.Attributes["USED_LICENSES"])
                                feature.UsedLic = featureNode.Attributes["USED_LICENSES"].Value;
                            if (null != featureNode.Attributes["TOTAL_LICENSES"])
                                feature.TotalLic = featureNode.Attributes["TOTAL_LICENSES"].Value;                                
                            // The nearest enclosing LICENSE_PATH supplies the host. The XPath
                            // above only selects features inside a LICENSE_PATH, so PathNode is
                            // found for every feature.
                            XmlNode PathNode = featureNode.SelectSingleNode("ancestor::LICENSE_PATH[1]");
                            if (null != PathNode.Attributes["HOST"])
                                feature.HostName = PathNode.Attributes["HOST"].Value;
                            XmlNodeList userNodes = featureNode.ChildNodes;
                            // Users may sit directly under FEATURE or inside a USED wrapper. Only
                            // the first child is tested, by case-sensitive name. If USED is not
                            // first, every child of FEATURE, whatever its name, is read as a user.
                            if (null != userNodes && userNodes.Count > 0 && userNodes.Item(0).Name == "USED")
                            {
                                userNodes = userNodes.Item(0).ChildNodes;
                            }                     
                            // A USED wrapper with no children leaves UserInfo null, so the feature
                            // gets a summary row but no user rows.
                            if (null != userNodes && userNodes.Count > 0)
                            {
                                feature.UserInfo = new List<UserCollection>();
                                foreach (XmlNode userNode in userNodes)
                                {
                                    user = new UserCollection();
                                    // Non-element children such as text or comments have null
                                    // Attributes and are skipped. An element carrying none of the
                                    // expected attributes still becomes a user with every field
                                    // null.
                                    if (null != userNode.Attributes)
                                    {
                                        if (null != userNode.Attributes["NAME"])
                                            user.UserName = userNode.Attributes["NAME"].Value;
                                        if (null != userNode.Attributes["HOST"])
                                            user.UserHost = userNode.Attributes["HOST"].Value;
                                        if (null != userNode.Attributes["IP"])
                                            user.UserIP = userNode.Attributes["IP"].Value;
                                        if (null != userNode.Attributes["USED_LICENSES"])
                                            user.UsedLic = userNode.Attributes["USED_LICENSES"].Value;
                                        if (null != userNode.Attributes["LOGIN_TIME"])
                                            user.LoginTime = userNode.Attributes["LOGIN_TIME"].Value;
                                        if (null != userNode.Attributes["CHECKOUT_TIME"])
                                            user.CheckOutTime = userNode.Attributes["CHECKOUT_TIME"].Value;
                                        if (null != userNode.Attributes["BORROW_EXPIRE_TIME"])
                                            user.BorrowExpireTime = userNode.Attributes["BORROW_EXPIRE_TIME"].Value;
                                        
                                        feature.UserInfo.Add(user);
                                    }
                                }
                            }

                            features.Add(feature);
                        }
                    }
                }

                if (null != features)
                {
                    foreach (var item in features)
                    {
                        DataRow drFeature = DTOutPut1.NewRow();
                        drFeature["Server"] = item.HostName;
                        drFeature["Feature"] = item.FeatureName;
                        drFeature["USED_LICENSES"] = item.UsedLic;
                        drFeature["TOTAL_LICENSES"] = item.TotalLic;
                        DTOutPut1.Rows.Add(drFeature);
                        
                        // Each user row repeats the feature's host and name, so the second table
                        // can be read without joining to the first.
                        if(null != item.UserInfo)
                        {
                            foreach(var userItem in item.UserInfo)
                            {
                                DataRow drFeatureUser = DTOutPut2.NewRow();
                                drFeatureUser["Server"] = item.HostName;
                                drFeatureUser["Feature"] = item.FeatureName;
                                drFeatureUser["User Name"] = userItem.UserName;
                                drFeatureUser["User Host"] = userItem.UserHost;
                                drFeatureUser["User IP"] = userItem.UserIP;
                                drFeatureUser["Used Licenses"] = userItem.UsedLic;
                                drFeatureUser["Login Time"] = userItem.LoginTime;
                                drFeatureUser["Checkout Time"] = userItem.CheckOutTime;
                                drFeatureUser["Borrow Expire Time"] = userItem.BorrowExpireTime;
                                DTOutPut2.Rows.Add(drFeatureUser);
                            }
                        }
                    }
                }

                //Add all DataTable to DataSet
                if (null != DTOutPut1)
                {
                    // Both tables are null only when the path was blank, and then nothing is
                    // added.
                    DS.Tables.Add(DTOutPut1);
                }
                if (null != DTOutPut2)
                {
                    DS.Tables.Add(DTOutPut2);
                }
                
                return DS;
            }
            catch (ArgumentOutOfRangeException)
            {
                // A bare throw rethrows with the original stack trace, and all three handlers
                // behave the same.
                throw;
            }
            catch (IOException)
            {
                throw;
            }
            catch (Exception)
            {
                throw;
            }
        }

        #endregion

        #region "Private methods"
        /// <summary>
        /// Creates the DataSet's DataTable to output 1 with out validating XML tag from XML file.
        /// </summary>
        /// <returns>Return a DataSet's DataTable</returns>
        private DataTable GetDataTableForOutPut1()
        {
            //Server: Host Name -> Check the 'HOST' for LICENSE_PATH
            DataTable dtTable = new DataTable();
            // Every column is typed as string, so counts stay text; sorting this column puts "10"
            // before "9". The names must match those used in GetData exactly, or setting the row
            // value throws ArgumentException.
            DataColumn dcServer = new DataColumn("Server");
                dcServer.DataType = System.Type.GetType("System.String");
                dtTable.Columns.Add(dcServer);

            DataColumn dcFeature = new DataColumn("Feature");
                dcFeature.DataType = System.Type.GetType("System.String");
                dtTable.Columns.Add(dcFeature);

            DataColumn dcUsedLicenses = new DataColumn("USED_LICENSES");
                dcUsedLicenses.DataType = System.Type.GetType("System.String");
                dtTable.Columns.Add(dcUsedLicenses);

            DataColumn dcTotalLicenses = new DataColumn("TOTAL_LICENSES");
                dcTotalLicenses.DataType = System.Type.GetType("System.String");
                dtTable.Columns.Add(dcTotalLicenses);

            return dtTable;
        }

        /// <summary>
        /// Creates the DataSet's DataTable to output 2 with out validating XML tag from XML file.
        /// </summary>
        /// <returns>Return a DataSet's DataTable</returns>
        private DataTable GetDataTableForOutPut2()
        {
            //Server: Host Name -> Check the 'HOST' for LICENSE_PATH
            DataTable dtTable = new DataTable();
            // Column names must match the indexer names in GetData. The time columns hold the
            // attribute text as written, not parsed dates.
            DataColumn dcServer = new DataColumn("Server");
            dcServer.DataType = System.Type.GetType("System.String");
            dtTable.Columns.Add(dcServer);

            DataColumn dcFeature = new DataColumn("Feature");
            dcFeature.DataType = System.Type.GetType("System.String");
            dtTable.Columns.Add(dcFeature);

            DataColumn dcUserName = new DataColumn("User Name");
            dcUserName.DataType = System.Type.GetType("System.String");
            dtTable.Columns.Add(dcUserName);

            DataColumn dcUserHost = new DataColumn("User Host");
            dcUserHost.DataType = System.Type.GetType("System.String");
            dtTable.Columns.Add(dcUserHost);

            DataColumn dcUserIP = new DataColumn("User IP");
            dcUserIP.DataType = System.Type.GetType("System.String");
            dtTable.Columns.Add(dcUserIP);

            DataColumn dcUsedLicenses = new DataColumn("Used Licenses");
            dcUsedLicenses.DataType = System.Type.GetType("System.String");
            dtTable.Columns.Add(dcUsedLicenses);

            DataColumn dcLoginTime = new DataColumn("Login Time");
            dcLoginTime.DataType = System.Type.GetType("System.String");
            dtTable.Columns.Add(dcLoginTime);

            DataColumn dcCheckoutTime = new DataColumn("Checkout Time");
            dcCheckoutTime.DataType = System.Type.GetType("System.String");
            dtTable.Columns.Add(dcCheckoutTime);

            DataColumn dcBorrowExpireTime = new DataColumn("Borrow Expire Time");
            dcBorrowExpireTime.DataType = System.Type.GetType("System.String");
            dtTable.Columns.Add(dcBorrowExpireTime);
            
            return dtTable;
        }

        /// <summary>
        /// Validate the XML file format and fixed the tags.
        /// </summary>
        /// <param name="FilePath">Path of XML file</param>
        /// <returns>Return XML file Path</returns>
        private string XMLFileErrorCorection(string FilePath)
        {
            try
            {
                //Create a temporary XML file
                string strFilePathNew = Environment.CurrentDirectory + "\\Temp_" + Path.GetFileName(FilePath);
                // The temp path uses only the file name, so two inputs with the same name in
                // different folders share one temp file. The copy also stays on disk after the
                // call. A previous run leaves it hidden, and Windows refuses to copy over a hidden
                // file, so it is deleted first.
                if (File.Exists(strFilePathNew))
                {
                    File.Delete(strFilePathNew);
                }
                File.Copy(FilePath, strFilePathNew, true);
                File.SetAttributes(strFilePathNew, FileAttributes.Hidden);
                
                StringBuilder strBuild = new StringBuilder();
                string[] strArr = File.ReadAllLines(strFilePathNew);
                foreach (string strItem in strArr)
                {
                    // Only lines holding both '<' and '>' survive, so blank lines, text lines and
                    // any tag split across several lines are dropped before repair. Indentation is
                    // trimmed, so nested lines are tested and searched like the others below.
                    if (strItem.Contains("<") && strItem.Contains(">"))
                        strBuild.Append(strItem.Trim() + "\n");
                }
                // Each kept line ended with "\n", so the split leaves one trailing empty string.
                // That string does not start with '<' and is dropped by the next loop.
                strArr = strBuild.ToString().Split('\n');

                strBuild = new StringBuilder();
                int intArrCnt = 0;
                // A line that still does not start with '<' after trimming matches neither branch
                // and is left out of the rewritten file.
                foreach (string strItem in strArr)
                {
                    // Processing instructions, self-closing tags, closing tags and the bare USED
                    // and FEATURE opening tags (in any case) are copied unchanged, with no search
                    // for a matching close.
                    if ((strItem.StartsWith("<?") && strItem.EndsWith("?>")) || //Start and End XML Tag check
                        (strItem.StartsWith("<") && strItem.EndsWith("/>")) ||
                        (strItem.StartsWith("</") && strItem.EndsWith(">")) ||
                        strItem.ToUpper().Equals("<USED>") ||
                        strItem.ToUpper().Equals("</USED>") ||
                        strItem.ToUpper().Equals("</FEATURE>") ||
                        strItem.ToUpper().Equals("<FEATURE>"))
                    {
                        strBuild.Append(strItem + "\r\n");
                    }
                    else if (strItem.StartsWith("<") && strItem.EndsWith(">")) //auto correct XML tag
                    {
                        string strTagName = string.Empty;
                        bool blnItemFound = false;
                        // The tag name runs from after '<' to the first space, or to just before
                        // the final '>' when there is none. For example, '<FEATURE NAME="A"
                        // USED_LICENSES="2">' gives FEATURE and '<LM-X>' gives LM-X. Index 0
                        // cannot be a space because the line starts with '<'.
                        if (strItem.IndexOf(' ') > 0)
                        {
                            strTagName = strItem.Substring(1, strItem.IndexOf(' ') - 1);
                        }
                        else
                        {
                            strTagName = strItem.Substring(1, strItem.Length - 2);
                        }
                        // Any later line that equals the closing tag counts, with no nesting
                        // check. A close belonging to a later element of the same name therefore
                        // also keeps this one open.
                        strTagName = "</" + strTagName + ">";
                        // The search covers only later lines and needs an exact, case-sensitive
                        // match of the whole trimmed line, so a differently cased closing tag does
                        // not count as found.
                        for (int intIndex = intArrCnt + 1; intIndex < strArr.Length; intIndex++)
                        {
                            if (strArr[intIndex].Equals(strTagName))
                            {
                                blnItemFound = true;
                                break;
                            }
                        }
                        //XML tag for denial list
                        if (strItem == "<DENIALS>")
                            blnItemFound = true;
                        
                        // With no close found, '<FEATURE NAME="A">' becomes '<FEATURE NAME="A"/>'.
                        // The user lines after it then become its siblings, not its children, and
                        // GetData no longer reads them as users of that feature.
                        if (!blnItemFound)
                        {
                            strTagName = strItem.Replace(">", "/>");
                            strBuild.Append(strTagName + "\r\n");
                        }
                        else
                        {
                            strBuild.Append(strItem + "\r\n");
                        }
                    }
                    // The counter advances for every line, including dropped ones, so it always
                    // equals the current index in strArr that the search above starts from.
                    intArrCnt = intArrCnt + 1;
                }
                // The copy was marked hidden, and Windows refuses to overwrite a hidden file when
                // File.WriteAllText creates it, so the file is deleted before the rewrite.
                File.Delete(strFilePathNew);
                File.WriteAllText(strFilePathNew, strBuild.ToString());
                File.SetAttributes(strFilePathNew, FileAttributes.Hidden);

                // The caller loads this path; the repaired file is left in the current directory
                // and is replaced on the next call for the same file name.
                return strFilePathNew;
            }
            catch (Exception ex)
            {
                throw ex;
            }
        }
        #endregion
    }
}
