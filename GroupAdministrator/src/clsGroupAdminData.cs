/*
 * Reads and writes the administration tables for applications, servers, users and hosts, their
 * groups, the junction tables that place members in groups, and a table of wildcard rules. Each
 * list method hands fixed SQL text to ExecuteDataSet, which builds its own Database from the
 * default configuration and returns a DataSet outside any caller transaction. Each write method
 * runs its statements on the Database and DbTransaction the caller passes, so several calls can be
 * committed or rolled back together. Add/update methods take a "hidden" argument holding the
 * record's previous key: empty means a new record; otherwise a COUNT query picks INSERT or UPDATE
 * keyed on the old value.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Data.OleDb;
using System.Data.Common;
using Microsoft.Practices.EnterpriseLibrary.Data;

namespace Group_Administrator
{
    /// <summary>
    /// Keeps no fields, so one instance can serve any number of calls; nothing is cached and every
    /// method rebuilds its commands on each call. Write methods return true or throw, because their
    /// exception handlers rethrow instead of returning false.
    /// </summary>
    public class clsGroupAdminData
    {
        /// <summary>
        /// Lists every application with its Description and MaxLic, sorted by AppName. Like the
        /// other list methods it reads through ExecuteDataSet on a fresh Database, so it does not
        /// take part in any transaction a caller has open.
        /// </summary>
        public DataSet GetAppNameList()
        {
            try
            {
                string strQuery = string.Empty;
                strQuery = "SELECT AppName,Description,MaxLic FROM tblAppName ORDER BY AppName";
                return ExecuteDataSet(strQuery, "GetAppNameList");
            }
            catch (Exception)
            {
                throw;
            }
        }
        /*----------------------------------------------------------------------------------------------------------*/
        public DataSet GetAppGroupList()
        {
            // Reads the application group table ordered by group name, returning AppGroupName,
            // Description and MaxLic for each group.
            string strQuery = string.Empty;
            strQuery = "SELECT AppGroupName,Description,MaxLic FROM tblAppGroups ORDER BY AppGroupName";
            return ExecuteDataSet(strQuery, "GetAppGroupList");
        }
        /*----------------------------------------------------------------------------------------------------------*/
        public DataSet GetAppGroupJunctionList()
        {
            string strQuery = string.Empty;
            // The LEFT JOIN keeps every application even when it has no junction row: such apps
            // come back with a DBNull AppGroupName, and an app linked to two groups appears twice.
            // For example, app A in groups G1 and G2 plus an ungrouped app B yields the rows
            // (A,G1), (A,G2) and (B,null).
            strQuery = "SELECT tblAppName.AppName,tblAppGroupsJunction.AppGroupName FROM tblAppName LEFT JOIN tblAppGroupsJunction ON tblAppName.AppName = tblAppGroupsJunction.AppName ORDER BY tblAppName.AppName";
            return ExecuteDataSet(strQuery, "GetAppGroupJunctionList");
        }
        /*----------------------------------------------------------------------------------------------------------*/
        public DataSet GetAppGroupJunctionListFiltered()
        {
            string strQuery = string.Empty;
            // Returns only applications that have no row in tblAppGroupsJunction. The literal ''
            // aliased as AppGroupName gives the result the same two column names as the unfiltered
            // junction list, with an empty string in place of DBNull for the group.
            strQuery = "SELECT AppName,'' AS AppGroupName FROM tblAppName WHERE appname NOT IN (SELECT AppName FROM tblAppGroupsJunction) ORDER BY AppName";
            return ExecuteDataSet(strQuery, "GetAppGroupJunctionList");
        }
        /*----------------------------------------------------------------------------------------------------------*/
        public bool AddUpdateAppName(Database db, DbTransaction transaction, string strAppName, string strAppDesc, int MaxLic, string strAppNameHidden)
        {
            // strAppNameHidden carries the AppName the record had when it was loaded, and an empty
            // value means a new application is being created. The non-empty path looks the old
            // name up and then either edits and possibly renames that row or, if the row is gone,
            // inserts a new one.
            string strQuery = string.Empty;
            try
            {
                if (strAppNameHidden != string.Empty)
                {
                    // Counts rows under the old name rather than the new one, because the UPDATE
                    // below finds its target row by @AppNameHidden.
                    strQuery = "SELECT Count(AppName) FROM tblAppName WHERE AppName=@AppNameHidden";
                    // Each statement text is prefixed on its own because every GetSqlStringCommand
                    // call below builds a separate command from its own string.
                    strQuery = SetLanguageToQuery(db, strQuery);

                    // Parameters are created from the command itself, so they are of the same
                    // provider type as the command they are added to.
                    DbCommand dbCommand = db.GetSqlStringCommand(strQuery);
                    DbParameter dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.String;
                    dParam.ParameterName = "@AppNameHidden";
                    dParam.Value = strAppNameHidden;
                    dbCommand.Parameters.Add(dParam);

                    // Runs on the caller's transaction, so a row that was inserted or renamed
                    // earlier in the same transaction is included in this count.
                    object objRecordExist = db.ExecuteScalar(dbCommand, transaction);

                    // A DBNull result or a count of zero means no row has the old name, so the
                    // record is inserted with the new values; any other count selects the UPDATE.
                    // Example: hidden "Calc" with count 1 and new name "Calc2" rewrites that row's
                    // AppName, Description and MaxLic, while hidden "Calc" with count 0 inserts
                    // "Calc2" as a new row.
                    if (objRecordExist.Equals(DBNull.Value) || objRecordExist.Equals(0))
                    {
                        strQuery = "INSERT INTO tblAppName (AppName,Description,MaxLic) VALUES(@AppName,@Description,@MaxLic)";
                    }
                    else
                    {
                        strQuery = "UPDATE  tblAppName SET AppName=@AppName,Description=@Description,MaxLic=@MaxLic WHERE AppName=@AppNameHidden";
                    }

                    strQuery = SetLanguageToQuery(db, strQuery);

                    // A new command is built for whichever text was chosen, and all four
                    // parameters are bound in both cases; the INSERT text simply has no
                    // @AppNameHidden placeholder.
                    dbCommand = db.GetSqlStringCommand(strQuery);
                    dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.String;
                    dParam.ParameterName = "@AppName";
                    dParam.Value = strAppName;
                    dbCommand.Parameters.Add(dParam);

                    dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.String;
                    dParam.ParameterName = "@Description";
                    dParam.Value = strAppDesc;
                    dbCommand.Parameters.Add(dParam);

                    dParam = dbCommand.CreateParameter();
                    // MaxLic is the only parameter bound as Int32; all the other values in this
                    // method are bound as strings.
                    dParam.DbType = DbType.Int32;
                    dParam.ParameterName = "@MaxLic";
                    dParam.Value = MaxLic;
                    dbCommand.Parameters.Add(dParam);

                    dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.String;
                    dParam.ParameterName = "@AppNameHidden";
                    dParam.Value = strAppNameHidden;
                    dbCommand.Parameters.Add(dParam);

                    db.ExecuteNonQuery(dbCommand, transaction);
                }
                else
                {
                    // With an empty hidden name the row is inserted at once, with no existence
                    // check. What happens when the AppName is already present is therefore decided
                    // by the table, not by this method.
                    strQuery = "INSERT INTO tblAppName (AppName,Description,MaxLic) VALUES(@AppName,@Description,@MaxLic)";

                    strQuery = SetLanguageToQuery(db, strQuery);

                    DbCommand dbCommand = db.GetSqlStringCommand(strQuery);
                    DbParameter dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.String;
                    dParam.ParameterName = "@AppName";
                    dParam.Value = strAppName;
                    dbCommand.Parameters.Add(dParam);

                    dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.String;
                    dParam.ParameterName = "@Description";
                    dParam.Value = strAppDesc;
                    dbCommand.Parameters.Add(dParam);

                    dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.Int32;
                    dParam.ParameterName = "@MaxLic";
                    dParam.Value = MaxLic;
                    dbCommand.Parameters.Add(dParam);

                    db.ExecuteNonQuery(dbCommand, transaction);
                }
            }
            catch (Exception ex)
            {
                throw (ex);
            }
            // Execution reaches this point only after every statement has run. Failures leave
            // through the catch as exceptions, so this method never returns false.
            return true;
        }
        /*--------------------------------------------------------------------------------------------------*/
        public bool AddUpdateAppGroupName(Database db, DbTransaction transaction, string strAppGroup, string strAppGroupDesc, int MaxLic, string strAppGroupHidden)
        {
            // strInnerQuery stays empty unless an existing group is being updated. That emptiness
            // is what later decides whether the dependent tables are renamed as well.
            string strQuery = string.Empty;
            string strInnerQuery = string.Empty;

            try
            {
                if (strAppGroupHidden != string.Empty)
                {
                    // Existence is checked under the old group name, because the UPDATE targets
                    // its row by @AppGroupNameHidden.
                    strQuery = "SELECT Count(AppGroupName) FROM tblAppGroups WHERE AppGroupName=@AppGroupNameHidden";

                    strQuery = SetLanguageToQuery(db, strQuery);

                    DbCommand dbCommand = db.GetSqlStringCommand(strQuery);
                    DbParameter dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.String;
                    dParam.ParameterName = "@AppGroupNameHidden";
                    dParam.Value = strAppGroupHidden;
                    dbCommand.Parameters.Add(dParam);


                    object objRecordExist = db.ExecuteScalar(dbCommand, transaction);

                    // A count of zero or DBNull inserts the group under the new name. Otherwise
                    // the group row is updated, and the wildcard rename query is prepared for the
                    // follow-up step.
                    if (objRecordExist.Equals(DBNull.Value) || objRecordExist.Equals(0))
                    {
                        strQuery = "INSERT INTO tblAppGroups (AppGroupName,Description,MaxLic) VALUES(@AppGroupName,@Description,@MaxLic)";
                    }
                    else
                    {
                        strQuery = "UPDATE  tblAppGroups SET AppGroupName=@AppGroupName,Description=@Description,MaxLic=@MaxLic WHERE AppGroupName=@AppGroupNameHidden";

                        /*Updating tblWildcard*/
                        strInnerQuery = "UPDATE tblWildcard SET ItemGroup=@AppGroupName WHERE ItemGroup=@AppGroupNameHidden AND ItemType='Feature'";
                        // The wildcard rename only touches rows whose ItemType is 'Feature', so
                        // wildcard rows of other item types that use the same group text are left
                        // as they are.
                        strInnerQuery = SetLanguageToQuery(db, strInnerQuery);
                    }

                    strQuery = SetLanguageToQuery(db, strQuery);

                    dbCommand = db.GetSqlStringCommand(strQuery);
                    dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.String;
                    dParam.ParameterName = "@AppGroupName";
                    dParam.Value = strAppGroup;
                    dbCommand.Parameters.Add(dParam);

                    dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.String;
                    dParam.ParameterName = "@Description";
                    dParam.Value = strAppGroupDesc;
                    dbCommand.Parameters.Add(dParam);

                    dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.Int32;
                    dParam.ParameterName = "@MaxLic";
                    dParam.Value = MaxLic;
                    dbCommand.Parameters.Add(dParam);

                    // @AppGroupNameHidden is bound even when the INSERT text was chosen; only the
                    // UPDATE refers to it.
                    dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.String;
                    dParam.ParameterName = "@AppGroupNameHidden";
                    dParam.Value = strAppGroupHidden;
                    dbCommand.Parameters.Add(dParam);

                    // The group row is written first. The dependent renames below run only after
                    // this statement succeeds, and all of them share the caller's transaction.
                    db.ExecuteNonQuery(dbCommand, transaction);

                    // Runs only after an UPDATE. Example: renaming hidden "Office" to "Suite"
                    // changes the tblWildcard rows that have ItemGroup "Office" and ItemType
                    // "Feature" to "Suite". It then moves every tblAppGroupsJunction row from
                    // "Office" to "Suite", so the members stay attached to the renamed group.
                    if (strInnerQuery != string.Empty)
                    {
                        // strInnerQuery already carries its language prefix from the update
                        // branch, so it is not prefixed again here.
                        dbCommand = db.GetSqlStringCommand(strInnerQuery);

                        dParam = dbCommand.CreateParameter();
                        dParam.DbType = DbType.String;
                        dParam.ParameterName = "@AppGroupName";
                        dParam.Value = strAppGroup;
                        dbCommand.Parameters.Add(dParam);

                        dParam = dbCommand.CreateParameter();
                        dParam.DbType = DbType.String;
                        dParam.ParameterName = "@AppGroupNameHidden";
                        dParam.Value = strAppGroupHidden;
                        dbCommand.Parameters.Add(dParam);

                        db.ExecuteNonQuery(dbCommand, transaction);

                        // The same variable is reused for the junction rename. It is not checked
                        // again after this point, so reusing it does not change the branch
                        // decision above.
                        strInnerQuery = " UPDATE tblAppGroupsJunction SET AppGroupName=@AppGroupName WHERE AppGroupName=@AppGroupNameHidden ";
                        strInnerQuery = SetLanguageToQuery(db, strInnerQuery);

                        dbCommand = db.GetSqlStringCommand(strInnerQuery);

                        dParam = dbCommand.CreateParameter();
                        dParam.DbType = DbType.String;
                        dParam.ParameterName = "@AppGroupName";
                        dParam.Value = strAppGroup;
                        dbCommand.Parameters.Add(dParam);

                        dParam = dbCommand.CreateParameter();
                        dParam.DbType = DbType.String;
                        dParam.ParameterName = "@AppGroupNameHidden";
                        dParam.Value = strAppGroupHidden;
                        dbCommand.Parameters.Add(dParam);

                        db.ExecuteNonQuery(dbCommand, transaction);
                    }

                }
                else // new data
                {
                    // The new-group path is a plain INSERT with no count query, mirroring the
                    // new-application path.
                    strQuery = "INSERT INTO tblAppGroups (AppGroupName,Description,MaxLic) VALUES(@AppGroupName,@Description,@MaxLic)";
                    strQuery = SetLanguageToQuery(db, strQuery);

                    DbCommand dbCommand = db.GetSqlStringCommand(strQuery);
                    DbParameter dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.String;
                    dParam.ParameterName = "@AppGroupName";
                    dParam.Value = strAppGroup;
                    dbCommand.Parameters.Add(dParam);

                    dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.String;
                    dParam.ParameterName = "@Description";
                    dParam.Value = strAppGroupDesc;
                    dbCommand.Parameters.Add(dParam);

                    dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.Int32;
                    dParam.ParameterName = "@MaxLic";
                    dParam.Value = MaxLic;
                    dbCommand.Parameters.Add(dParam);

                    db.ExecuteNonQuery(dbCommand, transaction);
                }
            }
            catch (Exception ex)
            {
                throw (ex);
            }
            return true;
        }
        /*--------------------------------------------------------------------------------------------------*/
        public bool AddUpdateAppGroupsJunction(Database db, DbTransaction transaction, string strAppName, string strAppGroup, string strAppGroupHidden)
        {
            // Reconciles one application's group membership. strAppGroup is the group now chosen
            // and strAppGroupHidden is the group the app had before; together they select a move,
            // delete, add or no-op, each keyed on the pair (AppName, AppGroupName) in
            // tblAppGroupsJunction.
            string strQuery = string.Empty;

            // "None" is the value that stands for no group. Turning it into an empty string lets
            // the four empty/non-empty combinations below cover it. Example: chosen "None" with
            // previous "Tools" takes the delete branch.
            if (strAppGroup == "None")
            {
                strAppGroup = string.Empty;
            }

            try
            {
                // Both groups present: the app is moved from the old group to the new one, unless
                // it is already in the new group.
                if (strAppGroup != string.Empty && strAppGroupHidden != string.Empty)
                {
                    strQuery = "SELECT Count(AppName) FROM tblAppGroupsJunction WHERE AppName=@AppName AND AppGroupName=@AppGroupName";
                    strQuery = SetLanguageToQuery(db, strQuery);

                    DbCommand dbCommand = db.GetSqlStringCommand(strQuery);
                    DbParameter dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.String;
                    dParam.ParameterName = "@AppName";
                    dParam.Value = strAppName;
                    dbCommand.Parameters.Add(dParam);

                    dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.String;
                    dParam.ParameterName = "@AppGroupName";
                    dParam.Value = strAppGroup;
                    dbCommand.Parameters.Add(dParam);

                    object objRecordExist = db.ExecuteScalar(dbCommand, transaction);

                    // If the app already has a row for the new group (a non-zero count), or the
                    // count is DBNull, nothing is written and true is returned. This also covers
                    // the case where the new and old group have the same name, since the existing
                    // row is counted.
                    if (objRecordExist.Equals(DBNull.Value) || !objRecordExist.Equals(0))
                    {
                        return true;
                    }

                    // Moves the row in place by changing its AppGroupName from the old value to
                    // the new one. If the app had no row for the old group, the WHERE matches
                    // nothing and no row is added.
                    strQuery = "UPDATE  tblAppGroupsJunction SET AppName=@AppName,AppGroupName=@AppGroupName WHERE AppName=@AppName AND AppGroupName=@AppGroupNameHidden";
                    strQuery = SetLanguageToQuery(db, strQuery);

                    dbCommand = db.GetSqlStringCommand(strQuery);
                    dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.String;
                    dParam.ParameterName = "@AppName";
                    dParam.Value = strAppName;
                    dbCommand.Parameters.Add(dParam);

                    dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.String;
                    dParam.ParameterName = "@AppGroupName";
                    dParam.Value = strAppGroup;
                    dbCommand.Parameters.Add(dParam);

                    dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.String;
                    dParam.ParameterName = "@AppGroupNameHidden";
                    dParam.Value = strAppGroupHidden;
                    dbCommand.Parameters.Add(dParam);

                    db.ExecuteNonQuery(dbCommand, transaction);
                }
                else if (strAppGroup == string.Empty && strAppGroupHidden != string.Empty) // delete
                {
                    // Group cleared: only the row for the previous group is removed, and any other
                    // group rows of the same application are kept.
                    strQuery = "DELETE FROM tblAppGroupsJunction WHERE AppName=@AppName AND AppGroupName=@AppGroupNameHidden";
                    strQuery = SetLanguageToQuery(db, strQuery);

                    DbCommand dbCommand = db.GetSqlStringCommand(strQuery);
                    DbParameter dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.String;
                    dParam.ParameterName = "@AppName";
                    dParam.Value = strAppName;
                    dbCommand.Parameters.Add(dParam);

                    dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.String;
                    dParam.ParameterName = "@AppGroupNameHidden";
                    dParam.Value = strAppGroupHidden;
                    dbCommand.Parameters.Add(dParam);

                    db.ExecuteNonQuery(dbCommand, transaction);
                }
                else if (strAppGroup != string.Empty && strAppGroupHidden == string.Empty)
                {
                    // New group and no previous group: the pair is counted to decide between
                    // INSERT and UPDATE.
                    strQuery = "SELECT Count(AppName) FROM tblAppGroupsJunction WHERE AppName=@AppName AND AppGroupName=@AppGroupName";
                    strQuery = SetLanguageToQuery(db, strQuery);

                    DbCommand dbCommand = db.GetSqlStringCommand(strQuery);
                    DbParameter dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.String;
                    dParam.ParameterName = "@AppName";
                    dParam.Value = strAppName;
                    dbCommand.Parameters.Add(dParam);

                    dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.String;
                    dParam.ParameterName = "@AppGroupName";
                    dParam.Value = strAppGroup;
                    dbCommand.Parameters.Add(dParam);

                    object objRecordExist = db.ExecuteScalar(dbCommand, transaction);
                    if (objRecordExist.Equals(DBNull.Value) || objRecordExist.Equals(0))
                    {
                        strQuery = "INSERT INTO tblAppGroupsJunction (AppName,AppGroupName) VALUES(@AppName,@AppGroupName)";
                    }
                    else
                    {
                        // For a pair that already exists, the UPDATE writes back the same AppName
                        // and AppGroupName that its WHERE matched, so the table ends up as it was.
                        strQuery = "UPDATE  tblAppGroupsJunction SET AppName=@AppName,AppGroupName=@AppGroupName WHERE AppName=@AppName AND AppGroupName=@AppGroupName";
                    }
                    strQuery = SetLanguageToQuery(db, strQuery);

                    dbCommand = db.GetSqlStringCommand(strQuery);
                    dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.String;
                    dParam.ParameterName = "@AppName";
                    dParam.Value = strAppName;
                    dbCommand.Parameters.Add(dParam);

                    dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.String;
                    dParam.ParameterName = "@AppGroupName";
                    dParam.Value = strAppGroup;
                    dbCommand.Parameters.Add(dParam);

                    db.ExecuteNonQuery(dbCommand, transaction);
                }
                else if (strAppGroup == string.Empty && strAppGroupHidden == string.Empty)
                {
                    // Neither a new nor an old group is given, so there is nothing to reconcile
                    // and no statement is run.
                    return true;
                }
            }
            catch (Exception ex)
            {
                throw (ex);
            }
            return true;
        }
        /*--------------------------------------------------------------------------------------------------*/
        public bool DeleteAppName(Database db, DbTransaction transaction, string strAppName)
        {
            // Deletes the application row and then its junction rows, both on the caller's
            // transaction, so they commit or roll back together. The SQL is prepared before the
            // try block, and bResult becomes true only after both deletes have run.
            bool bResult = false;
            DbCommand dbCommand;
            string strQuery = "DELETE  FROM tblAppName WHERE AppName=@AppName";
            strQuery = SetLanguageToQuery(db, strQuery);
            try
            {
                dbCommand = db.GetSqlStringCommand(strQuery);
                DbParameter dParam = dbCommand.CreateParameter();
                dParam.DbType = DbType.String;
                dParam.ParameterName = "@AppName";
                dParam.Value = strAppName;
                dbCommand.Parameters.Add(dParam);
                db.ExecuteNonQuery(dbCommand, transaction);

                // Clearing the junction rows by AppName means the NOT IN subquery of
                // GetAppGroupJunctionListFiltered finds no leftover row for this name, so a later
                // application with the same name starts out ungrouped.
                strQuery = "DELETE FROM tblAppGroupsJunction WHERE AppName=@AppName";
                strQuery = SetLanguageToQuery(db, strQuery);

                dbCommand = db.GetSqlStringCommand(strQuery);
                dParam = dbCommand.CreateParameter();
                dParam.DbType = DbType.String;
                dParam.ParameterName = "@AppName";
                dParam.Value = strAppName;
                dbCommand.Parameters.Add(dParam);
                db.ExecuteNonQuery(dbCommand, transaction);

                bResult = true;
            }
            catch (Exception ex)
            {
                throw (ex);
            }

            return bResult;
        }
        /*--------------------------------------------------------------------------------------------------*/
        public bool DeleteAppGroup(Database db, DbTransaction transaction, string strAppGroup)
        {
            // Deletes the group row and then every junction row for it; apps that were members
            // then show as having no group in the junction lists. tblWildcard rows are not
            // touched.
            bool bResult = false;
            DbCommand dbCommand;
            string strQuery = "DELETE  FROM tblAppGroups WHERE AppGroupName=@AppGroupName";
            strQuery = SetLanguageToQuery(db, strQuery);
            try
            {
                dbCommand = db.GetSqlStringCommand(strQuery);
                DbParameter dParam = dbCommand.CreateParameter();
                dParam.DbType = DbType.String;
                dParam.ParameterName = "@AppGroupName";
                dParam.Value = strAppGroup;
                dbCommand.Parameters.Add(dParam);
                db.ExecuteNonQuery(dbCommand, transaction);

                strQuery = "DELETE FROM tblAppGroupsJunction WHERE AppGroupName=@AppGroupName";
                strQuery = SetLanguageToQuery(db, strQuery);

                dbCommand = db.GetSqlStringCommand(strQuery);
                dParam = dbCommand.CreateParameter();
                dParam.DbType = DbType.String;
                dParam.ParameterName = "@AppGroupName";
                dParam.Value = strAppGroup;
                dbCommand.Parameters.Add(dParam);
                db.ExecuteNonQuery(dbCommand, transaction);

                bResult = true;
            }
            catch (Exception ex)
            {
                throw (ex);
            }

            return bResult;
        }
        /*--------------------------------------------------------------------------------------------------*/
        public bool DeleteAppGroupsJunction(Database db, DbTransaction transaction, string strAppName, string strAppGroup)
        {
            // Removes a single membership pair; the application and group rows themselves stay.
            bool bResult = false;
            DbCommand dbCommand;
            string strQuery = "DELETE FROM tblAppGroupsJunction WHERE AppName=@AppName AND AppGroupName=@AppGroupName";
            strQuery = SetLanguageToQuery(db, strQuery);
            try
            {
                dbCommand = db.GetSqlStringCommand(strQuery);
                DbParameter dParam = dbCommand.CreateParameter();
                dParam.DbType = DbType.String;
                dParam.ParameterName = "@AppName";
                dParam.Value = strAppName;
                dbCommand.Parameters.Add(dParam);

                dParam = dbCommand.CreateParameter();
                dParam.DbType = DbType.String;
                dParam.ParameterName = "@AppGroupName";
                dParam.Value = strAppGroup;
                dbCommand.Parameters.Add(dParam);

                db.ExecuteNonQuery(dbCommand, transaction);
                bResult = true;
            }
            catch (Exception ex)
            {
                throw (ex);
            }

            return bResult;
        }

        /// <summary>
        /// Server counterpart of GetAppNameList: returns ServerName, Description and MaxLic,
        /// ordered by ServerName.
        /// </summary>
        public DataSet GetServerNameList()
        {
            string strQuery = string.Empty;
            strQuery = "SELECT ServerName,Description,MaxLic FROM tblServerNames ORDER BY ServerName";
            return ExecuteDataSet(strQuery, "GetServerNameList");
        }
        /*----------------------------------------------------------------------------------------------------------*/
        public DataSet GetServerGroupList()
        {
            string strQuery = string.Empty;
            strQuery = "SELECT  ServerGroupName,Description,MaxLic FROM tblServerGroups ORDER BY ServerGroupName";
            return ExecuteDataSet(strQuery, "GetServerGroupList");
        }
        /*----------------------------------------------------------------------------------------------------------*/
        public DataSet GetServerGroupJunctionList()
        {
            string strQuery = string.Empty;
            // Same LEFT JOIN shape as the application junction list: every server appears,
            // ungrouped ones with a DBNull ServerGroupName and multi-group ones once per group.
            strQuery = "SELECT tblServerNames.ServerName, tblServerGroupsJunction.ServerGroupName FROM tblServerNames LEFT JOIN tblServerGroupsJunction ON tblServerNames.ServerName = tblServerGroupsJunction.ServerName ORDER BY tblServerNames.ServerName";
            return ExecuteDataSet(strQuery, "GetServerGroupJunctionList");
        }
        /*----------------------------------------------------------------------------------------------------------*/
        public DataSet GetServerGroupJunctionListFiltered()
        {
            string strQuery = string.Empty;
            // Returns servers with no junction row, using '' as ServerGroupName so the columns
            // line up with the unfiltered list.
            strQuery = "SELECT ServerName,'' AS ServerGroupName FROM tblServerNames WHERE ServerName NOT IN (SELECT ServerName FROM tblServerGroupsJunction) ORDER BY ServerName";
            return ExecuteDataSet(strQuery, "GetServerGroupJunctionList");
        }
        /*----------------------------------------------------------------------------------------------------------*/
        public bool AddUpdateServerName(Database db, DbTransaction transaction, string strServerName, string strServerDesc, int MaxLic, string strServerNameHidden)
        {
            // Same hidden-name scheme as AddUpdateAppName: an empty strServerNameHidden means a
            // direct insert; otherwise the row is counted under the old name and then updated or
            // inserted.
            string strQuery = string.Empty;
            try
            {
                if (strServerNameHidden != string.Empty)
                {
                    strQuery = "SELECT Count(ServerName) FROM tblServerNames WHERE ServerName=@ServerNameHidden";
                    strQuery = SetLanguageToQuery(db, strQuery);

                    DbCommand dbCommand = db.GetSqlStringCommand(strQuery);
                    DbParameter dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.String;
                    dParam.ParameterName = "@ServerNameHidden";
                    dParam.Value = strServerNameHidden;
                    dbCommand.Parameters.Add(dParam);

                    object objRecordExist = db.ExecuteScalar(dbCommand, transaction);

                    // A count of zero or DBNull means the old name no longer exists, so the edit
                    // becomes an insert under strServerName. Example: editing "srv1" into "srv2"
                    // after "srv1" was deleted inserts "srv2".
                    if (objRecordExist.Equals(DBNull.Value) || objRecordExist.Equals(0))
                    {
                        strQuery = "INSERT INTO tblServerNames (ServerName,Description,MaxLic) VALUES(@ServerName,@Description,@MaxLic)";
                    }
                    else
                    {
                        strQuery = "UPDATE  tblServerNames SET ServerName=@ServerName,Description=@Description,MaxLic=@MaxLic WHERE ServerName=@ServerNameHidden";
                    }

                    strQuery = SetLanguageToQuery(db, strQuery);

                    dbCommand = db.GetSqlStringCommand(strQuery);
                    dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.String;
                    dParam.ParameterName = "@ServerName";
                    dParam.Value = strServerName;
                    dbCommand.Parameters.Add(dParam);

                    dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.String;
                    dParam.ParameterName = "@Description";
                    dParam.Value = strServerDesc;
                    dbCommand.Parameters.Add(dParam);

                    dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.Int32;
                    dParam.ParameterName = "@MaxLic";
                    dParam.Value = MaxLic;
                    dbCommand.Parameters.Add(dParam);

                    dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.String;
                    dParam.ParameterName = "@ServerNameHidden";
                    dParam.Value = strServerNameHidden;
                    dbCommand.Parameters.Add(dParam);

                    db.ExecuteNonQuery(dbCommand, transaction);
                }
                else
                {
                    // The new-server path inserts without counting first.
                    strQuery = "INSERT INTO tblServerNames (ServerName,Description,MaxLic) VALUES(@ServerName,@Description,@MaxLic)";

                    strQuery = SetLanguageToQuery(db, strQuery);

                    DbCommand dbCommand = db.GetSqlStringCommand(strQuery);
                    DbParameter dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.String;
                    dParam.ParameterName = "@ServerName";
                    dParam.Value = strServerName;
                    dbCommand.Parameters.Add(dParam);

                    dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.String;
                    dParam.ParameterName = "@Description";
                    dParam.Value = strServerDesc;
                    dbCommand.Parameters.Add(dParam);

                    dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.Int32;
                    dParam.ParameterName = "@MaxLic";
                    dParam.Value = MaxLic;
                    dbCommand.Parameters.Add(dParam);

                    db.ExecuteNonQuery(dbCommand, transaction);
                }
            }
            catch (Exception ex)
            {
                throw (ex);
            }
            return true;
        }
        /*--------------------------------------------------------------------------------------------------*/
        public bool AddUpdateServerGroupName(Database db, DbTransaction transaction, string strServerGroup, string strServerGroupDesc, int MaxLic, string strServerGroupHidden)
        {
            // As with application groups, strInnerQuery doubles as the marker that an existing
            // server group is being renamed.
            string strQuery = string.Empty;
            string strInnerQuery = string.Empty;

            try
            {
                if (strServerGroupHidden != string.Empty)
                {
                    strQuery = "SELECT Count(ServerGroupName) FROM tblServerGroups WHERE ServerGroupName=@ServerGroupNameHidden";

                    strQuery = SetLanguageToQuery(db, strQuery);

                    DbCommand dbCommand = db.GetSqlStringCommand(strQuery);
                    DbParameter dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.String;
                    dParam.ParameterName = "@ServerGroupNameHidden";
                    dParam.Value = strServerGroupHidden;
                    dbCommand.Parameters.Add(dParam);


                    object objRecordExist = db.ExecuteScalar(dbCommand, transaction);

                    if (objRecordExist.Equals(DBNull.Value) || objRecordExist.Equals(0))
                    {
                        strQuery = "INSERT INTO tblServerGroups (ServerGroupName,Description,MaxLic) VALUES(@ServerGroupName,@Description,@MaxLic)";
                    }
                    else
                    {
                        // The group row is updated by its old name, and the wildcard rename
                        // prepared next is limited to rows whose ItemType is 'Server'.
                        strQuery = "UPDATE  tblServerGroups SET ServerGroupName=@ServerGroupName,Description=@Description,MaxLic=@MaxLic WHERE ServerGroupName=@ServerGroupNameHidden";

                        /*Updating tblWildcard*/
                        strInnerQuery = "UPDATE tblWildcard SET ItemGroup=@ServerGroupName WHERE ItemGroup=@ServerGroupNameHidden AND ItemType='Server'";
                        strInnerQuery = SetLanguageToQuery(db, strInnerQuery);
                    }

                    strQuery = SetLanguageToQuery(db, strQuery);

                    dbCommand = db.GetSqlStringCommand(strQuery);
                    dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.String;
                    dParam.ParameterName = "@ServerGroupName";
                    dParam.Value = strServerGroup;
                    dbCommand.Parameters.Add(dParam);

                    dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.String;
                    dParam.ParameterName = "@Description";
                    dParam.Value = strServerGroupDesc;
                    dbCommand.Parameters.Add(dParam);

                    dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.Int32;
                    dParam.ParameterName = "@MaxLic";
                    dParam.Value = MaxLic;
                    dbCommand.Parameters.Add(dParam);

                    dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.String;
                    dParam.ParameterName = "@ServerGroupNameHidden";
                    dParam.Value = strServerGroupHidden;
                    dbCommand.Parameters.Add(dParam);

                    db.ExecuteNonQuery(dbCommand, transaction);

                    // After a server group update, moves the tblWildcard rows with ItemType
                    // 'Server' and the tblServerGroupsJunction rows from the old group name to the
                    // new one, so members and wildcard rules follow the renamed group.
                    if (strInnerQuery != string.Empty)
                    {
                        dbCommand = db.GetSqlStringCommand(strInnerQuery);

                        dParam = dbCommand.CreateParameter();
                        dParam.DbType = DbType.String;
                        dParam.ParameterName = "@ServerGroupName";
                        dParam.Value = strServerGroup;
                        dbCommand.Parameters.Add(dParam);

                        dParam = dbCommand.CreateParameter();
                        dParam.DbType = DbType.String;
                        dParam.ParameterName = "@ServerGroupNameHidden";
                        dParam.Value = strServerGroupHidden;
                        dbCommand.Parameters.Add(dParam);

                        db.ExecuteNonQuery(dbCommand, transaction);

                        // The server junction table stores group names rather than IDs, which is
                        // why it has to be rewritten on every rename.
                        strInnerQuery = " UPDATE tblServerGroupsJunction SET ServerGroupName=@ServerGroupName WHERE ServerGroupName=@ServerGroupNameHidden ";
                        strInnerQuery = SetLanguageToQuery(db, strInnerQuery);

                        dbCommand = db.GetSqlStringCommand(strInnerQuery);

                        dParam = dbCommand.CreateParameter();
                        dParam.DbType = DbType.String;
                        dParam.ParameterName = "@ServerGroupName";
                        dParam.Value = strServerGroup;
                        dbCommand.Parameters.Add(dParam);

                        dParam = dbCommand.CreateParameter();
                        dParam.DbType = DbType.String;
                        dParam.ParameterName = "@ServerGroupNameHidden";
                        dParam.Value = strServerGroupHidden;
                        dbCommand.Parameters.Add(dParam);

                        db.ExecuteNonQuery(dbCommand, transaction);
                    }

                }
                else // new data
                {
                    // A new server group is inserted directly, without an existence check.
                    strQuery = "INSERT INTO tblServerGroups (ServerGroupName,Description,MaxLic) VALUES(@ServerGroupName,@Description,@MaxLic)";
                    strQuery = SetLanguageToQuery(db, strQuery);

                    DbCommand dbCommand = db.GetSqlStringCommand(strQuery);
                    DbParameter dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.String;
                    dParam.ParameterName = "@ServerGroupName";
                    dParam.Value = strServerGroup;
                    dbCommand.Parameters.Add(dParam);

                    dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.String;
                    dParam.ParameterName = "@Description";
                    dParam.Value = strServerGroupDesc;
                    dbCommand.Parameters.Add(dParam);

                    dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.Int32;
                    dParam.ParameterName = "@MaxLic";
                    dParam.Value = MaxLic;
                    dbCommand.Parameters.Add(dParam);

                    db.ExecuteNonQuery(dbCommand, transaction);
                }
            }
            catch (Exception ex)
            {
                throw (ex);
            }
            return true;
        }
        /*--------------------------------------------------------------------------------------------------*/
        public bool AddUpdateServerGroupsJunction(Database db, DbTransaction transaction, string strServerName, string strServerGroupName, string strServerGroupNameHidden)
        {
            // Server version of the membership reconciliation: the chosen and previous group names
            // pick a move, delete, add or no-op on tblServerGroupsJunction.
            string strQuery = string.Empty;

            // "None" becomes an empty string, so it behaves exactly like having no group.
            if (strServerGroupName == "None")
            {
                strServerGroupName = string.Empty;
            }

            try
            {
                if (strServerGroupName != string.Empty && strServerGroupNameHidden != string.Empty)
                {
                    strQuery = "SELECT Count(ServerName) FROM tblServerGroupsJunction WHERE ServerName=@ServerName AND ServerGroupName=@ServerGroupName";
                    strQuery = SetLanguageToQuery(db, strQuery);

                    DbCommand dbCommand = db.GetSqlStringCommand(strQuery);
                    DbParameter dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.String;
                    dParam.ParameterName = "@ServerName";
                    dParam.Value = strServerName;
                    dbCommand.Parameters.Add(dParam);

                    dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.String;
                    dParam.ParameterName = "@ServerGroupName";
                    dParam.Value = strServerGroupName;
                    dbCommand.Parameters.Add(dParam);

                    object objRecordExist = db.ExecuteScalar(dbCommand, transaction);

                    // If the server is already a member of the new group (a non-zero count) or the
                    // count is DBNull, the method returns true without writing.
                    if (objRecordExist.Equals(DBNull.Value) || !objRecordExist.Equals(0))
                    {
                        return true;
                    }

                    // Renames the server's row for the old group to the new group. The server's
                    // rows for other groups are untouched, because the WHERE includes the old
                    // group name.
                    strQuery = "UPDATE  tblServerGroupsJunction SET ServerName=@ServerName,ServerGroupName=@ServerGroupName WHERE ServerName=@ServerName AND ServerGroupName=@ServerGroupNameHidden";
                    strQuery = SetLanguageToQuery(db, strQuery);

                    dbCommand = db.GetSqlStringCommand(strQuery);
                    dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.String;
                    dParam.ParameterName = "@ServerName";
                    dParam.Value = strServerName;
                    dbCommand.Parameters.Add(dParam);

                    dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.String;
                    dParam.ParameterName = "@ServerGroupName";
                    dParam.Value = strServerGroupName;
                    dbCommand.Parameters.Add(dParam);

                    dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.String;
                    dParam.ParameterName = "@ServerGroupNameHidden";
                    dParam.Value = strServerGroupNameHidden;
                    dbCommand.Parameters.Add(dParam);

                    db.ExecuteNonQuery(dbCommand, transaction);
                }
                else if (strServerGroupName == string.Empty && strServerGroupNameHidden != string.Empty) // delete
                {
                    // Removes only the previous group's row for this server.
                    strQuery = "DELETE FROM tblServerGroupsJunction WHERE ServerName=@ServerName AND ServerGroupName=@ServerGroupNameHidden";
                    strQuery = SetLanguageToQuery(db, strQuery);

                    DbCommand dbCommand = db.GetSqlStringCommand(strQuery);
                    DbParameter dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.String;
                    dParam.ParameterName = "@ServerName";
                    dParam.Value = strServerName;
                    dbCommand.Parameters.Add(dParam);

                    dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.String;
                    dParam.ParameterName = "@ServerGroupNameHidden";
                    dParam.Value = strServerGroupNameHidden;
                    dbCommand.Parameters.Add(dParam);

                    db.ExecuteNonQuery(dbCommand, transaction);
                }
                else if (strServerGroupName != string.Empty && strServerGroupNameHidden == string.Empty)
                {
                    strQuery = "SELECT Count(ServerName) FROM tblServerGroupsJunction WHERE ServerName=@ServerName AND ServerGroupName=@ServerGroupName";
                    strQuery = SetLanguageToQuery(db, strQuery);

                    DbCommand dbCommand = db.GetSqlStringCommand(strQuery);
                    DbParameter dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.String;
                    dParam.ParameterName = "@ServerName";
                    dParam.Value = strServerName;
                    dbCommand.Parameters.Add(dParam);

                    dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.String;
                    dParam.ParameterName = "@ServerGroupName";
                    dParam.Value = strServerGroupName;
                    dbCommand.Parameters.Add(dParam);

                    object objRecordExist = db.ExecuteScalar(dbCommand, transaction);
                    // A count of zero or DBNull inserts the pair. An existing pair is rewritten
                    // with its own values, so the table does not change.
                    if (objRecordExist.Equals(DBNull.Value) || objRecordExist.Equals(0))
                    {
                        strQuery = "INSERT INTO tblServerGroupsJunction (ServerName,ServerGroupName) VALUES(@ServerName,@ServerGroupName)";
                    }
                    else
                    {
                        strQuery = "UPDATE  tblServerGroupsJunction SET ServerName=@ServerName,ServerGroupName=@ServerGroupName WHERE ServerName=@ServerName AND ServerGroupName=@ServerGroupName";
                    }
                    strQuery = SetLanguageToQuery(db, strQuery);

                    dbCommand = db.GetSqlStringCommand(strQuery);
                    dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.String;
                    dParam.ParameterName = "@ServerName";
                    dParam.Value = strServerName;
                    dbCommand.Parameters.Add(dParam);

                    dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.String;
                    dParam.ParameterName = "@ServerGroupName";
                    dParam.Value = strServerGroupName;
                    dbCommand.Parameters.Add(dParam);

                    db.ExecuteNonQuery(dbCommand, transaction);
                }
                else if (strServerGroupName == string.Empty && strServerGroupNameHidden == string.Empty)
                {
                    // Both names are empty, so the method returns true without having run any
                    // statement.
                    return true;
                }
            }
            catch (Exception ex)
            {
                throw (ex);
            }
            return true;
        }
        /*--------------------------------------------------------------------------------------------------*/
        public bool DeleteServerName(Database db, DbTransaction transaction, string strServerName)
        {
            // Deletes the server row and then every junction row for that server, both on the same
            // transaction.
            bool bResult = false;
            DbCommand dbCommand;
            string strQuery = "DELETE  FROM tblServerNames WHERE ServerName=@ServerName";
            strQuery = SetLanguageToQuery(db, strQuery);
            try
            {
                dbCommand = db.GetSqlStringCommand(strQuery);
                DbParameter dParam = dbCommand.CreateParameter();
                dParam.DbType = DbType.String;
                dParam.ParameterName = "@ServerName";
                dParam.Value = strServerName;
                dbCommand.Parameters.Add(dParam);
                db.ExecuteNonQuery(dbCommand, transaction);

                strQuery = "DELETE FROM tblServerGroupsJunction WHERE ServerName=@ServerName";
                strQuery = SetLanguageToQuery(db, strQuery);

                dbCommand = db.GetSqlStringCommand(strQuery);
                dParam = dbCommand.CreateParameter();
                dParam.DbType = DbType.String;
                dParam.ParameterName = "@ServerName";
                dParam.Value = strServerName;
                dbCommand.Parameters.Add(dParam);
                db.ExecuteNonQuery(dbCommand, transaction);

                bResult = true;
            }
            catch (Exception ex)
            {
                throw (ex);
            }

            return bResult;
        }
        /*--------------------------------------------------------------------------------------------------*/
        public bool DeleteServerGroup(Database db, DbTransaction transaction, string strServerGroup)
        {
            // Deletes the server group and then its membership rows; tblWildcard rows that name
            // the group remain.
            bool bResult = false;
            DbCommand dbCommand;
            string strQuery = "DELETE  FROM tblServerGroups WHERE ServerGroupName=@ServerGroupName";
            strQuery = SetLanguageToQuery(db, strQuery);
            try
            {
                dbCommand = db.GetSqlStringCommand(strQuery);
                DbParameter dParam = dbCommand.CreateParameter();
                dParam.DbType = DbType.String;
                dParam.ParameterName = "@ServerGroupName";
                dParam.Value = strServerGroup;
                dbCommand.Parameters.Add(dParam);
                db.ExecuteNonQuery(dbCommand, transaction);

                strQuery = "DELETE FROM tblServerGroupsJunction WHERE ServerGroupName=@ServerGroupName";
                strQuery = SetLanguageToQuery(db, strQuery);

                dbCommand = db.GetSqlStringCommand(strQuery);
                dParam = dbCommand.CreateParameter();
                dParam.DbType = DbType.String;
                dParam.ParameterName = "@ServerGroupName";
                dParam.Value = strServerGroup;
                dbCommand.Parameters.Add(dParam);
                db.ExecuteNonQuery(dbCommand, transaction);

                bResult = true;
            }
            catch (Exception ex)
            {
                throw (ex);
            }

            return bResult;
        }
        /*--------------------------------------------------------------------------------------------------*/
        public bool DeleteServerGroupsJunction(Database db, DbTransaction transaction, string strServerName, string strServerGroup)
        {
            // Deletes one server/group pair only.
            bool bResult = false;
            DbCommand dbCommand;
            string strQuery = "DELETE FROM tblServerGroupsJunction WHERE ServerName=@ServerName AND ServerGroupName=@ServerGroupName";
            strQuery = SetLanguageToQuery(db, strQuery);
            try
            {
                dbCommand = db.GetSqlStringCommand(strQuery);
                DbParameter dParam = dbCommand.CreateParameter();
                dParam.DbType = DbType.String;
                dParam.ParameterName = "@ServerName";
                dParam.Value = strServerName;
                dbCommand.Parameters.Add(dParam);

                dParam = dbCommand.CreateParameter();
                dParam.DbType = DbType.String;
                dParam.ParameterName = "@ServerGroupName";
                dParam.Value = strServerGroup;
                dbCommand.Parameters.Add(dParam);

                db.ExecuteNonQuery(dbCommand, transaction);
                bResult = true;
            }
            catch (Exception ex)
            {
                throw (ex);
            }

            return bResult;
        }
        /*--------------------------------------------------------------------------------------------------*/
        public DataSet GetUserList()
        {
            // Users carry three description columns and no MaxLic, unlike the other item tables.
            string strQuery = string.Empty;
            strQuery = "SELECT UserName,UserDescription1,UserDescription2,UserDescription3 FROM tblUserDetails ORDER BY UserName";
            return ExecuteDataSet(strQuery, "GetUserList");
        }
        /*--------------------------------------------------------------------------------------------------*/
        public DataSet GetUserGroupList()
        {
            string strQuery = string.Empty;
            strQuery = "SELECT GroupName,GroupDescription,MaxLic FROM tblGroups ORDER BY GroupName";
            // Returns GroupName, GroupDescription and MaxLic from tblGroups, ordered by GroupName.
            return ExecuteDataSet(strQuery, "GetDataAppNameDesc");
        }
        /*--------------------------------------------------------------------------------------------------*/
        public DataSet GetUserNameGroupList()
        {
            string strQuery = string.Empty;
            // User membership goes through GroupId: users join tblUserNameGroup by UserName, then
            // tblGroups by GroupId to turn the ID into a name. Example: user "ann" with a row for
            // GroupId 4, where group 4 is "Dev", comes back as (ann, Dev). A user with no
            // membership row, or one whose GroupId has no tblGroups row, comes back with a DBNull
            // GroupName.
            strQuery = "SELECT tblUserDetails.UserName, tblGroups.GroupName "
                + "FROM (tblUserDetails LEFT JOIN tblUserNameGroup ON tblUserDetails.UserName = tblUserNameGroup.UserName)"
                + " LEFT JOIN tblGroups ON tblUserNameGroup.GroupId =  tblGroups.GroupId ORDER BY tblUserDetails.UserName";
            return ExecuteDataSet(strQuery, "GetUserNameGroupList");
        }
        /*----------------------------------------------------------------------------------------------------------*/
        public DataSet GetUserNameGroupListFiltered()
        {
            string strQuery = string.Empty;
            // Returns users absent from tblUserNameGroup, with an empty-string GroupName column to
            // match the joined list.
            strQuery = "SELECT UserName,'' AS GroupName FROM tblUserDetails WHERE UserName NOT IN (SELECT UserName FROM tblUserNameGroup) ORDER BY UserName";
            return ExecuteDataSet(strQuery, "GetUserNameGroupList");
        }
        /*--------------------------------------------------------------------------------------------------*/
        public bool AddUpdateUserName(Database db, DbTransaction transaction, string strUserName, string strUserDescription1, string strUserDescription2, string strUserDescription3, string strUserNameHidden)
        {
            // Same hidden-key pattern as the other item tables, keyed on UserName and writing the
            // three description columns.
            string strQuery = string.Empty;
            try
            {
                if (strUserNameHidden != string.Empty)
                {
                    strQuery = "SELECT Count(UserName) FROM tblUserDetails WHERE UserName=@UserNameHidden";
                    strQuery = SetLanguageToQuery(db, strQuery);

                    DbCommand dbCommand = db.GetSqlStringCommand(strQuery);
                    DbParameter dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.String;
                    dParam.ParameterName = "@UserNameHidden";
                    dParam.Value = strUserNameHidden;
                    dbCommand.Parameters.Add(dParam);

                    object objRecordExist = db.ExecuteScalar(dbCommand, transaction);

                    // A count of zero or DBNull means the old user name is not in the table, so
                    // the user is inserted under strUserName. Otherwise the row found by the old
                    // name is updated, which also renames it when the two names differ.
                    if (objRecordExist.Equals(DBNull.Value) || objRecordExist.Equals(0))
                    {
                        strQuery = "INSERT INTO tblUserDetails (UserName,UserDescription1,UserDescription2,UserDescription3) VALUES(@UserName,@UserDescription1,@UserDescription2,@UserDescription3)";
                    }
                    else
                    {
                        strQuery = "UPDATE  tblUserDetails SET UserName=@UserName,UserDescription1=@UserDescription1,UserDescription2=@UserDescription2,UserDescription3=@UserDescription3 WHERE UserName=@UserNameHidden";
                    }

                    strQuery = SetLanguageToQuery(db, strQuery);

                    dbCommand = db.GetSqlStringCommand(strQuery);
                    dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.String;
                    dParam.ParameterName = "@UserName";
                    dParam.Value = strUserName;
                    dbCommand.Parameters.Add(dParam);

                    dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.String;
                    dParam.ParameterName = "@UserDescription1";
                    dParam.Value = strUserDescription1;
                    dbCommand.Parameters.Add(dParam);

                    dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.String;
                    dParam.ParameterName = "@UserDescription2";
                    dParam.Value = strUserDescription2;
                    dbCommand.Parameters.Add(dParam);

                    dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.String;
                    dParam.ParameterName = "@UserDescription3";
                    dParam.Value = strUserDescription3;
                    dbCommand.Parameters.Add(dParam);

                    dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.String;
                    dParam.ParameterName = "@UserNameHidden";
                    dParam.Value = strUserNameHidden;
                    dbCommand.Parameters.Add(dParam);

                    db.ExecuteNonQuery(dbCommand, transaction);
                }
                else
                {
                    // The new-user path runs no existence check.
                    strQuery = "INSERT INTO tblUserDetails (UserName,UserDescription1,UserDescription2,UserDescription3) VALUES(@UserName,@UserDescription1,@UserDescription2,@UserDescription3)";

                    strQuery = SetLanguageToQuery(db, strQuery);

                    DbCommand dbCommand = db.GetSqlStringCommand(strQuery);
                    DbParameter dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.String;
                    dParam.ParameterName = "@UserName";
                    dParam.Value = strUserName;
                    dbCommand.Parameters.Add(dParam);

                    dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.String;
                    dParam.ParameterName = "@UserDescription1";
                    dParam.Value = strUserDescription1;
                    dbCommand.Parameters.Add(dParam);

                    dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.String;
                    dParam.ParameterName = "@UserDescription2";
                    dParam.Value = strUserDescription2;
                    dbCommand.Parameters.Add(dParam);

                    dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.String;
                    dParam.ParameterName = "@UserDescription3";
                    dParam.Value = strUserDescription3;
                    dbCommand.Parameters.Add(dParam);


                    db.ExecuteNonQuery(dbCommand, transaction);

                }
            }
            catch (Exception ex)
            {
                throw (ex);
            }
            return true;
        }
        /*--------------------------------------------------------------------------------------------------*/
        public bool AddUpdateUserGroupName(Database db, DbTransaction transaction, string strUserGroup, string strUserGroupDesc, int intMaxLic, string strUserGroupHidden)
        {
            // Same hidden-name pattern as the other group tables, with GroupDescription in place
            // of Description and the wildcard rename limited to ItemType 'User'. No membership
            // rewrite is needed, because tblUserNameGroup refers to groups by GroupId and the
            // rename leaves GroupId unchanged.
            string strQuery = string.Empty;
            string strInnerQuery = string.Empty;

            try
            {
                if (strUserGroupHidden != string.Empty)
                {
                    // Counts by the old GroupName, which is also the WHERE key of the update;
                    // GroupId is neither read nor written by this method.
                    strQuery = "SELECT Count(GroupName) FROM tblGroups WHERE GroupName=@GroupNameHidden";

                    strQuery = SetLanguageToQuery(db, strQuery);

                    DbCommand dbCommand = db.GetSqlStringCommand(strQuery);
                    DbParameter dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.String;
                    dParam.ParameterName = "@GroupNameHidden";
                    dParam.Value = strUserGroupHidden;
                    dbCommand.Parameters.Add(dParam);


                    object objRecordExist = db.ExecuteScalar(dbCommand, transaction);

                    if (objRecordExist.Equals(DBNull.Value) || objRecordExist.Equals(0))
                    {
                        strQuery = "INSERT INTO tblGroups (GroupName,GroupDescription,MaxLic) VALUES(@GroupName,@GroupDescription,@MaxLic)";
                    }
                    else // update
                    {
                        strQuery = "UPDATE  tblGroups SET GroupName=@GroupName,GroupDescription=@GroupDescription,MaxLic=@MaxLic WHERE GroupName=@GroupNameHidden";

                        // The wildcard rename is prepared here and executed only after the group
                        // row update succeeds.
                        strInnerQuery = "UPDATE tblWildcard SET ItemGroup=@GroupName WHERE ItemGroup=@GroupNameHidden AND ItemType='User'";
                        strInnerQuery = SetLanguageToQuery(db, strInnerQuery);
                    }

                    strQuery = SetLanguageToQuery(db, strQuery);

                    dbCommand = db.GetSqlStringCommand(strQuery);
                    dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.String;
                    dParam.ParameterName = "@GroupName";
                    dParam.Value = strUserGroup;
                    dbCommand.Parameters.Add(dParam);

                    dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.String;
                    dParam.ParameterName = "@GroupDescription";
                    dParam.Value = strUserGroupDesc;
                    dbCommand.Parameters.Add(dParam);

                    dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.Int32;
                    dParam.ParameterName = "@MaxLic";
                    dParam.Value = intMaxLic;
                    dbCommand.Parameters.Add(dParam);

                    dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.String;
                    dParam.ParameterName = "@GroupNameHidden";
                    dParam.Value = strUserGroupHidden;
                    dbCommand.Parameters.Add(dParam);

                    db.ExecuteNonQuery(dbCommand, transaction);

                    // Runs only when the update branch was taken. It rewrites ItemGroup from the
                    // old name to the new one for the 'User' wildcard rows.
                    if (strInnerQuery != string.Empty)
                    {
                        dbCommand = db.GetSqlStringCommand(strInnerQuery);

                        dParam = dbCommand.CreateParameter();
                        dParam.DbType = DbType.String;
                        dParam.ParameterName = "@GroupName";
                        dParam.Value = strUserGroup;
                        dbCommand.Parameters.Add(dParam);

                        dParam = dbCommand.CreateParameter();
                        dParam.DbType = DbType.String;
                        dParam.ParameterName = "@GroupNameHidden";
                        dParam.Value = strUserGroupHidden;
                        dbCommand.Parameters.Add(dParam);

                        db.ExecuteNonQuery(dbCommand, transaction);
                    }
                }
                else
                {
                    // A new user group is inserted directly.
                    strQuery = "INSERT INTO tblGroups (GroupName,GroupDescription,MaxLic) VALUES(@GroupName,@GroupDescription,@MaxLic)";
                    strQuery = SetLanguageToQuery(db, strQuery);

                    DbCommand dbCommand = db.GetSqlStringCommand(strQuery);
                    DbParameter dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.String;
                    dParam.ParameterName = "@GroupName";
                    dParam.Value = strUserGroup;
                    dbCommand.Parameters.Add(dParam);

                    dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.String;
                    dParam.ParameterName = "@GroupDescription";
                    dParam.Value = strUserGroupDesc;
                    dbCommand.Parameters.Add(dParam);

                    dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.Int32;
                    dParam.ParameterName = "@MaxLic";
                    dParam.Value = intMaxLic;
                    dbCommand.Parameters.Add(dParam);

                    db.ExecuteNonQuery(dbCommand, transaction);
                }
            }
            catch (Exception ex)
            {
                throw (ex);
            }
            return true;
        }
        /*--------------------------------------------------------------------------------------------------*/
        public bool AddUpdateUserNameGroupJunction(Database db, DbTransaction transaction, string strUserName, string strGroupName, string strGroupNameHidden)
        {
            // Reconciles one user's group membership by group ID. Both group names are first
            // turned into GroupId values, with 0 standing for no group, and the pair of IDs then
            // selects a move, delete, add or no-op in tblUserNameGroup.
            string strQuery = string.Empty;

            int iGroupId = 0;
            int iGroupIdHidden = 0;

            DbCommand dbCommand;
            DbParameter dParam;

            // "None" skips the lookup and leaves iGroupId at 0. The two ID lookups run on the
            // caller's transaction without the SetLanguageToQuery prefix.
            if (strGroupName != "None")
            {

                strQuery = "SELECT GroupId FROM tblGroups WHERE GroupName=@GroupName";
                dbCommand = db.GetSqlStringCommand(strQuery);
                dParam = dbCommand.CreateParameter();
                dParam.DbType = DbType.String;
                dParam.ParameterName = "@GroupName";
                dParam.Value = strGroupName;
                dbCommand.Parameters.Add(dParam);
                // If no group has that name, ExecuteScalar returns null and Convert.ToInt32 turns
                // it into 0, so an unknown name is handled the same way as "None".
                iGroupId = Convert.ToInt32(db.ExecuteScalar(dbCommand, transaction));

            }

            // An empty previous name leaves iGroupIdHidden at 0, meaning the user had no group
            // before.
            if (strGroupNameHidden != string.Empty)
            {
                strQuery = "SELECT GroupId FROM tblGroups WHERE GroupName=@GroupName";
                dbCommand = db.GetSqlStringCommand(strQuery);
                dParam = dbCommand.CreateParameter();
                dParam.DbType = DbType.String;
                dParam.ParameterName = "@GroupName";
                dParam.Value = strGroupNameHidden;
                dbCommand.Parameters.Add(dParam);
                iGroupIdHidden = Convert.ToInt32(db.ExecuteScalar(dbCommand, transaction));
            }

            try
            {
                // If both IDs are set and differ, the membership is moved. Equal IDs match none of
                // the branches below and fall through to return true, since the membership is
                // already as requested. Example: new "Dev" = 3 with previous "Ops" = 5 moves the
                // user's row from 5 to 3.
                if (iGroupId != 0 && iGroupIdHidden != 0 && iGroupId != iGroupIdHidden)
                {
                    strQuery = "SELECT Count(UserName) FROM tblUserNameGroup WHERE UserName=@UserName AND GroupId=@GroupId";
                    strQuery = SetLanguageToQuery(db, strQuery);

                    dbCommand = db.GetSqlStringCommand(strQuery);
                    dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.String;
                    dParam.ParameterName = "@UserName";
                    dParam.Value = strUserName;
                    dbCommand.Parameters.Add(dParam);

                    dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.String;
                    dParam.ParameterName = "@GroupId";
                    dParam.Value = iGroupId;
                    dbCommand.Parameters.Add(dParam);

                    object objRecordExist = db.ExecuteScalar(dbCommand, transaction);

                    // A non-zero count means the user already belongs to the new group, so nothing
                    // is written.
                    if (objRecordExist.Equals(DBNull.Value) || !objRecordExist.Equals(0))
                    {
                        return true;

                    }

                    // Changes the user's row from the old GroupId to the new one. If the user had
                    // no row for the old ID, no row changes.
                    strQuery = "UPDATE  tblUserNameGroup SET UserName=@UserName,GroupId=@GroupId WHERE UserName=@UserName AND GroupId=@GroupIdHidden";
                    strQuery = SetLanguageToQuery(db, strQuery);

                    dbCommand = db.GetSqlStringCommand(strQuery);
                    dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.String;
                    dParam.ParameterName = "@UserName";
                    dParam.Value = strUserName;
                    dbCommand.Parameters.Add(dParam);

                    dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.String;
                    dParam.ParameterName = "@GroupId";
                    dParam.Value = iGroupId;
                    dbCommand.Parameters.Add(dParam);

                    dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.String;
                    dParam.ParameterName = "@GroupIdHidden";
                    dParam.Value = iGroupIdHidden;
                    dbCommand.Parameters.Add(dParam);

                    db.ExecuteNonQuery(dbCommand, transaction);
                }
                else if (iGroupId == 0 && iGroupIdHidden != 0) // delete
                {
                    // New ID 0 with an old ID present: the user's membership in the old group is
                    // removed.
                    strQuery = "DELETE FROM tblUserNameGroup WHERE UserName=@UserName AND GroupId=@GroupIdHidden";
                    strQuery = SetLanguageToQuery(db, strQuery);

                    dbCommand = db.GetSqlStringCommand(strQuery);
                    dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.String;
                    dParam.ParameterName = "@UserName";
                    dParam.Value = strUserName;
                    dbCommand.Parameters.Add(dParam);

                    dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.String;
                    dParam.ParameterName = "@GroupIdHidden";
                    dParam.Value = iGroupIdHidden;
                    dbCommand.Parameters.Add(dParam);

                    db.ExecuteNonQuery(dbCommand, transaction);
                }
                else if (iGroupId != 0 && iGroupIdHidden == 0)
                {
                    // New group and no previous group: the pair is counted, then inserted or
                    // rewritten unchanged.
                    strQuery = "SELECT Count(UserName) FROM tblUserNameGroup WHERE UserName=@UserName AND GroupId=@GroupId";
                    strQuery = SetLanguageToQuery(db, strQuery);

                    dbCommand = db.GetSqlStringCommand(strQuery);
                    dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.String;
                    dParam.ParameterName = "@UserName";
                    dParam.Value = strUserName;
                    dbCommand.Parameters.Add(dParam);

                    dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.String;
                    dParam.ParameterName = "@GroupId";
                    dParam.Value = iGroupId;
                    dbCommand.Parameters.Add(dParam);

                    object objRecordExist = db.ExecuteScalar(dbCommand, transaction);

                    if (objRecordExist.Equals(DBNull.Value) || objRecordExist.Equals(0))
                    {
                        strQuery = "INSERT INTO tblUserNameGroup (UserName,GroupId) VALUES(@UserName,@GroupId)";
                    }
                    else
                    {
                        strQuery = "UPDATE  tblUserNameGroup SET UserName=@UserName,GroupId=@GroupId WHERE UserName=@UserName AND GroupId=@GroupId";

                    }
                    strQuery = SetLanguageToQuery(db, strQuery);

                    dbCommand = db.GetSqlStringCommand(strQuery);
                    dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.String;
                    dParam.ParameterName = "@UserName";
                    dParam.Value = strUserName;
                    dbCommand.Parameters.Add(dParam);

                    dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.String;
                    dParam.ParameterName = "@GroupId";
                    dParam.Value = iGroupId;
                    dbCommand.Parameters.Add(dParam);

                    db.ExecuteNonQuery(dbCommand, transaction);
                }
                else if (iGroupId == 0 && iGroupIdHidden == 0)
                {
                    // Both IDs are 0, so there is nothing to reconcile.
                    return true;
                }
            }
            catch (Exception ex)
            {
                throw (ex);
            }
            return true;
        }
        /*--------------------------------------------------------------------------------------------------*/
        public bool DeleteUserName(Database db, DbTransaction transaction, string strUserName)
        {
            // Removes the user row and then all of that user's membership rows on the caller's
            // transaction; bResult becomes true only after both statements have run.
            bool bResult = false;
            DbCommand dbCommand;
            string strQuery = "DELETE FROM tblUserDetails WHERE UserName=@UserName";
            strQuery = SetLanguageToQuery(db, strQuery);
            try
            {
                dbCommand = db.GetSqlStringCommand(strQuery);
                DbParameter dParam = dbCommand.CreateParameter();
                dParam.DbType = DbType.String;
                dParam.ParameterName = "@UserName";
                dParam.Value = strUserName;
                dbCommand.Parameters.Add(dParam);

                db.ExecuteNonQuery(dbCommand, transaction);

                strQuery = "DELETE FROM tblUserNameGroup WHERE UserName=@UserName";
                strQuery = SetLanguageToQuery(db, strQuery);

                dbCommand = db.GetSqlStringCommand(strQuery);
                dParam = dbCommand.CreateParameter();
                dParam.DbType = DbType.String;
                dParam.ParameterName = "@UserName";
                dParam.Value = strUserName;
                dbCommand.Parameters.Add(dParam);

                db.ExecuteNonQuery(dbCommand, transaction);

                bResult = true;
            }
            catch (Exception ex)
            {
                throw (ex);
            }

            return bResult;
        }
        /*--------------------------------------------------------------------------------------------------*/
        public bool DeleteUserGroupName(Database db, DbTransaction transaction, string strUserGroupName)
        {
            // Order matters here: the GroupId must be read while the group row still exists, then
            // memberships are removed by that ID, and the group row is deleted last, by name.
            bool bResult = false;
            DbCommand dbCommand;
            string strQuery = "SELECT GroupId FROM tblGroups WHERE GroupName=@GroupName";
            strQuery = SetLanguageToQuery(db, strQuery);

            string strDeleteQuery = "DELETE FROM tblUserNameGroup WHERE GroupId=@GroupId";
            strDeleteQuery = SetLanguageToQuery(db, strDeleteQuery);

            try
            {
                dbCommand = db.GetSqlStringCommand(strQuery);
                DbParameter dParam = dbCommand.CreateParameter();
                dParam.DbType = DbType.String;
                dParam.ParameterName = "@GroupName";
                dParam.Value = strUserGroupName;
                dbCommand.Parameters.Add(dParam);
                // An unknown group name gives null from ExecuteScalar, which becomes 0, so the
                // following delete targets GroupId 0.
                int intGroupId = Convert.ToInt32(db.ExecuteScalar(dbCommand, transaction));


                dbCommand = db.GetSqlStringCommand(strDeleteQuery);
                dParam = dbCommand.CreateParameter();
                dParam.DbType = DbType.String;
                dParam.ParameterName = "@GroupId";
                dParam.Value = intGroupId;
                dbCommand.Parameters.Add(dParam);

                // Removes every user's membership in this group before the group row itself goes.
                db.ExecuteNonQuery(dbCommand, transaction);

                // strDeleteQuery is reused for the group row and prefixed again, since this is a
                // new text.
                strDeleteQuery = "DELETE FROM tblGroups WHERE GroupName=@GroupName";
                strDeleteQuery = SetLanguageToQuery(db, strDeleteQuery);

                dbCommand = db.GetSqlStringCommand(strDeleteQuery);
                dParam = dbCommand.CreateParameter();
                dParam.DbType = DbType.String;
                dParam.ParameterName = "@GroupName";
                dParam.Value = strUserGroupName;
                dbCommand.Parameters.Add(dParam);

                db.ExecuteNonQuery(dbCommand, transaction);
                bResult = true;
            }
            catch (Exception ex)
            {
                throw (ex);
            }

            return bResult;
        }
        /*--------------------------------------------------------------------------------------------------*/
        public bool DeleteUserNameGroupList(Database db, DbTransaction transaction, string strUserName, string strUserGroup)
        {
            // Removes one user's membership in one named group. The name is first resolved to its
            // GroupId, because tblUserNameGroup stores IDs.
            bool bResult = false;
            DbCommand dbCommand;
            string strQuery = "SELECT GroupId FROM tblGroups WHERE GroupName=@GroupName";
            strQuery = SetLanguageToQuery(db, strQuery);

            string strDeleteQuery = "DELETE FROM tblUserNameGroup WHERE UserName=@UserName AND GroupId=@GroupId";
            strDeleteQuery = SetLanguageToQuery(db, strDeleteQuery);

            try
            {
                dbCommand = db.GetSqlStringCommand(strQuery);
                DbParameter dParam = dbCommand.CreateParameter();
                dParam.DbType = DbType.String;
                dParam.ParameterName = "@GroupName";
                dParam.Value = strUserGroup;
                dbCommand.Parameters.Add(dParam);
                int intGroupId = Convert.ToInt32(db.ExecuteScalar(dbCommand, transaction));


                dbCommand = db.GetSqlStringCommand(strDeleteQuery);
                dParam = dbCommand.CreateParameter();
                dParam.DbType = DbType.String;
                dParam.ParameterName = "@UserName";
                dParam.Value = strUserName;
                dbCommand.Parameters.Add(dParam);

                dParam = dbCommand.CreateParameter();
                dParam.DbType = DbType.String;
                dParam.ParameterName = "@GroupId";
                dParam.Value = intGroupId;
                dbCommand.Parameters.Add(dParam);

                db.ExecuteNonQuery(dbCommand, transaction);
                bResult = true;
            }
            catch (Exception ex)
            {
                throw (ex);
            }

            return bResult;
        }
        /*----------------------------------------------------------------------------------------------------------*/
        public DataSet GetHostList()
        {
            string strQuery = string.Empty;
            // Hosts carry two descriptions and separate IPv4 and IPv6 text columns; rows come back
            // ordered by HostName.
            strQuery = "SELECT HostName,HostDescription1,HostDescription2,HostIPv4,HostIPv6 FROM tblHostDetails ORDER BY HostName";
            return ExecuteDataSet(strQuery, "GetHostList");
        }
        /*--------------------------------------------------------------------------------------------------*/
        public DataSet GetHostGroupList()
        {
            string strQuery = string.Empty;
            // Returns host groups with HostGroupDescription and MaxLic, ordered by name.
            strQuery = "SELECT HostGroupName,HostGroupDescription,MaxLic FROM tblHostGroups ORDER BY HostGroupName";
            return ExecuteDataSet(strQuery, "GetHostGroupList");
        }
        /*--------------------------------------------------------------------------------------------------*/
        public DataSet GetUserNameHostGroupList()
        {
            string strQuery = string.Empty;
            // A membership row's HostName may hold the host's name, its IPv4 text or its IPv6
            // text, and the OR join matches any of them before HostGroupId is turned into a group
            // name. Example: host H whose IPv4 column holds X, with a membership row stored under
            // X in group Lab, returns (H, Lab).
            strQuery = "SELECT tblHostDetails.HostName, tblHostGroups.HostGroupName "
                + " FROM (tblHostDetails LEFT JOIN tblUserNameHostGroup ON tblHostDetails.HostName = tblUserNameHostGroup.HostName"
                + " OR tblHostDetails.HostIPv4=tblUserNameHostGroup.HostName OR tblHostDetails.HostIPv6=tblUserNameHostGroup.HostName)"
                + " LEFT JOIN tblHostGroups ON tblHostGroups.HostGroupId=tblUserNameHostGroup.HostGroupId"
                + " ORDER BY tblHostDetails.HostName,tblHostDetails.HostIPv4,tblHostDetails.HostIPv6";

            return ExecuteDataSet(strQuery, "GetUserNameHostGroupList");
        }
        /*----------------------------------------------------------------------------------------------------------*/
        public DataSet GetUserNameHostGroupListFiltered()
        {
            string strQuery = string.Empty;
            // A host counts as ungrouped only when its name, its IPv4 text and its IPv6 text are
            // all absent from tblUserNameHostGroup. The IS NULL alternatives let hosts without an
            // address pass those tests.
            strQuery = "SELECT HostName,'' AS HostGroupName FROM tblHostDetails WHERE HostName NOT IN (SELECT HostName FROM tblUserNameHostGroup) AND (HostIPv4 NOT IN (SELECT HostName FROM tblUserNameHostGroup) OR HostIPv4 IS NULL) AND (HostIPv6 NOT IN (SELECT HostName FROM tblUserNameHostGroup) OR HostIPv6 IS NULL) ORDER BY HostName";
            return ExecuteDataSet(strQuery, "GetUserNameHostGroupList");
        }
        /*--------------------------------------------------------------------------------------------------*/
        public bool AddUpdateHostName(Database db, DbTransaction transaction, string strHostName, string strHostDescription1, string strHostDescription2, string HostIPv4, string HostIPv6, string strHostNameHidden, string HostIPv4Hidden, string HostIPv6Hidden)
        {
            // Host records are identified by name plus both addresses. The hidden values describe
            // the row as it was loaded, and the new values are either written over that row or
            // inserted.
            string strQuery = string.Empty;
            try
            {
                if (strHostNameHidden != string.Empty)
                {
                    // A row matches when HostName equals the old name and each address column
                    // either equals its old value or is NULL. Example: old name H, old IPv4 X and
                    // old IPv6 empty match a row (H, X, NULL) but not a row (H, Y, NULL).
                    strQuery = "SELECT Count(HostName) FROM tblHostDetails WHERE HostName=@HostNameHidden AND (HostIPv4=@HostIPv4Hidden OR HostIPv4 IS NULL) AND (HostIPv6=@HostIPv6Hidden OR HostIPv6 IS NULL)";
                    strQuery = SetLanguageToQuery(db, strQuery);

                    DbCommand dbCommand = db.GetSqlStringCommand(strQuery);
                    DbParameter dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.String;
                    dParam.ParameterName = "@HostNameHidden";
                    dParam.Value = strHostNameHidden;
                    dbCommand.Parameters.Add(dParam);

                    dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.String;
                    dParam.ParameterName = "@HostIPv4Hidden";
                    dParam.Value = HostIPv4Hidden;
                    dbCommand.Parameters.Add(dParam);

                    dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.String;
                    dParam.ParameterName = "@HostIPv6Hidden";
                    dParam.Value = HostIPv6Hidden;
                    dbCommand.Parameters.Add(dParam);

                    object objRecordExist = db.ExecuteScalar(dbCommand, transaction);

                    // A count of zero or DBNull inserts all five columns. Otherwise the UPDATE
                    // applies the same match condition, so it rewrites the rows the count found.
                    if (objRecordExist.Equals(DBNull.Value) || objRecordExist.Equals(0))
                    {
                        strQuery = "INSERT INTO tblHostDetails (HostName,HostDescription1,HostDescription2,HostIPv4,HostIPv6) VALUES(@HostName,@HostDescription1,@HostDescription2,@HostIPv4,@HostIPv6)";
                    }
                    else
                    {
                        // Because the WHERE uses only the hidden values, one UPDATE can change the
                        // name and both addresses at once.
                        strQuery = "UPDATE  tblHostDetails SET HostName=@HostName,HostDescription1=@HostDescription1,HostDescription2=@HostDescription2,HostIPv4=@HostIPv4,HostIPv6=@HostIPv6 WHERE HostName=@HostNameHidden AND (HostIPv4=@HostIPv4Hidden OR HostIPv4 IS NULL) AND (HostIPv6=@HostIPv6Hidden OR HostIPv6 IS NULL)";
                    }

                    strQuery = SetLanguageToQuery(db, strQuery);

                    dbCommand = db.GetSqlStringCommand(strQuery);
                    dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.String;
                    dParam.ParameterName = "@HostName";
                    dParam.Value = strHostName;
                    dbCommand.Parameters.Add(dParam);

                    dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.String;
                    dParam.ParameterName = "@HostDescription1";
                    dParam.Value = strHostDescription1;
                    dbCommand.Parameters.Add(dParam);

                    dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.String;
                    dParam.ParameterName = "@HostDescription2";
                    dParam.Value = strHostDescription2;
                    dbCommand.Parameters.Add(dParam);

                    dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.String;
                    dParam.ParameterName = "@HostIPv4";
                    dParam.Value = HostIPv4;
                    dbCommand.Parameters.Add(dParam);

                    dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.String;
                    dParam.ParameterName = "@HostIPv6";
                    dParam.Value = HostIPv6;
                    dbCommand.Parameters.Add(dParam);

                    dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.String;
                    dParam.ParameterName = "@HostNameHidden";
                    dParam.Value = strHostNameHidden;
                    dbCommand.Parameters.Add(dParam);


                    dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.String;
                    dParam.ParameterName = "@HostIPv4Hidden";
                    dParam.Value = HostIPv4Hidden;
                    dbCommand.Parameters.Add(dParam);

                    dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.String;
                    dParam.ParameterName = "@HostIPv6Hidden";
                    dParam.Value = HostIPv6Hidden;
                    dbCommand.Parameters.Add(dParam);

                    db.ExecuteNonQuery(dbCommand, transaction);
                }
                else
                {
                    // A new host is inserted with no existence check.
                    strQuery = "INSERT INTO tblHostDetails (HostName,HostDescription1,HostDescription2,HostIPv4,HostIPv6) VALUES(@HostName,@HostDescription1,@HostDescription2,@HostIPv4,@HostIPv6)";
                    strQuery = SetLanguageToQuery(db, strQuery);

                    DbCommand dbCommand = db.GetSqlStringCommand(strQuery);
                    DbParameter dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.String;
                    dParam.ParameterName = "@HostName";
                    dParam.Value = strHostName;
                    dbCommand.Parameters.Add(dParam);

                    dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.String;
                    dParam.ParameterName = "@HostDescription1";
                    dParam.Value = strHostDescription1;
                    dbCommand.Parameters.Add(dParam);

                    dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.String;
                    dParam.ParameterName = "@HostDescription2";
                    dParam.Value = strHostDescription2;
                    dbCommand.Parameters.Add(dParam);

                    dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.String;
                    dParam.ParameterName = "@HostIPv4";
                    dParam.Value = HostIPv4;
                    dbCommand.Parameters.Add(dParam);

                    dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.String;
                    dParam.ParameterName = "@HostIPv6";
                    dParam.Value = HostIPv6;
                    dbCommand.Parameters.Add(dParam);

                    db.ExecuteNonQuery(dbCommand, transaction);

                }
            }
            catch (Exception ex)
            {
                throw (ex);
            }
            return true;
        }
        /*--------------------------------------------------------------------------------------------------*/
        public bool AddUpdateUserHostGroupName(Database db, DbTransaction transaction, string strUserHostGroup, string strUserHostGroupDesc, int intMaxLic, string strUserHostGroupHidden)
        {
            // Same pattern as the user-group method, applied to tblHostGroups. Memberships refer
            // to HostGroupId, so only wildcard rows need renaming after an update.
            string strQuery = string.Empty;
            string strInnerQuery = string.Empty;

            try
            {
                if (strUserHostGroupHidden != string.Empty)
                {
                    strQuery = "SELECT Count(HostGroupName) FROM tblHostGroups WHERE HostGroupName=@HostGroupNameHidden";

                    strQuery = SetLanguageToQuery(db, strQuery);

                    DbCommand dbCommand = db.GetSqlStringCommand(strQuery);
                    DbParameter dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.String;
                    dParam.ParameterName = "@HostGroupNameHidden";
                    dParam.Value = strUserHostGroupHidden;
                    dbCommand.Parameters.Add(dParam);


                    object objRecordExist = db.ExecuteScalar(dbCommand, transaction);

                    if (objRecordExist.Equals(DBNull.Value) || objRecordExist.Equals(0))
                    {
                        strQuery = "INSERT INTO tblHostGroups (HostGroupName,HostGroupDescription,MaxLic) VALUES(@HostGroupName,@HostGroupDescription,@MaxLic)";
                    }
                    else // update
                    {
                        strQuery = "UPDATE  tblHostGroups SET HostGroupName=@HostGroupName,HostGroupDescription=@HostGroupDescription,MaxLic=@MaxLic WHERE HostGroupName=@HostGroupNameHidden";

                        // The wildcard rename covers the three host item types: 'Host', 'HostIPv4'
                        // and 'HostIPv6'.
                        strInnerQuery = "UPDATE tblWildcard SET ItemGroup=@HostGroupName WHERE ItemGroup=@HostGroupNameHidden AND (ItemType='Host' OR ItemType='HostIPv4' OR ItemType='HostIPv6')";
                        strInnerQuery = SetLanguageToQuery(db, strInnerQuery);
                    }

                    strQuery = SetLanguageToQuery(db, strQuery);

                    dbCommand = db.GetSqlStringCommand(strQuery);
                    dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.String;
                    dParam.ParameterName = "@HostGroupName";
                    dParam.Value = strUserHostGroup;
                    dbCommand.Parameters.Add(dParam);

                    dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.String;
                    dParam.ParameterName = "@HostGroupDescription";
                    dParam.Value = strUserHostGroupDesc;
                    dbCommand.Parameters.Add(dParam);

                    dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.Int32;
                    dParam.ParameterName = "@MaxLic";
                    dParam.Value = intMaxLic;
                    dbCommand.Parameters.Add(dParam);

                    dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.String;
                    dParam.ParameterName = "@HostGroupNameHidden";
                    dParam.Value = strUserHostGroupHidden;
                    dbCommand.Parameters.Add(dParam);

                    db.ExecuteNonQuery(dbCommand, transaction);

                    // Only after an update: moves those host wildcard rows from the old group name
                    // to the new one.
                    if (strInnerQuery != string.Empty)
                    {
                        dbCommand = db.GetSqlStringCommand(strInnerQuery);

                        dParam = dbCommand.CreateParameter();
                        dParam.DbType = DbType.String;
                        dParam.ParameterName = "@HostGroupName";
                        dParam.Value = strUserHostGroup;
                        dbCommand.Parameters.Add(dParam);

                        dParam = dbCommand.CreateParameter();
                        dParam.DbType = DbType.String;
                        dParam.ParameterName = "@HostGroupNameHidden";
                        dParam.Value = strUserHostGroupHidden;
                        dbCommand.Parameters.Add(dParam);

                        db.ExecuteNonQuery(dbCommand, transaction);
                    }
                }
                else
                {
                    strQuery = "INSERT INTO tblHostGroups (HostGroupName,HostGroupDescription,MaxLic) VALUES(@HostGroupName,@HostGroupDescription,@MaxLic)";
                    strQuery = SetLanguageToQuery(db, strQuery);

                    DbCommand dbCommand = db.GetSqlStringCommand(strQuery);
                    DbParameter dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.String;
                    dParam.ParameterName = "@HostGroupName";
                    dParam.Value = strUserHostGroup;
                    dbCommand.Parameters.Add(dParam);

                    dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.String;
                    dParam.ParameterName = "@HostGroupDescription";
                    dParam.Value = strUserHostGroupDesc;
                    dbCommand.Parameters.Add(dParam);

                    dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.Int32;
                    dParam.ParameterName = "@MaxLic";
                    dParam.Value = intMaxLic;
                    dbCommand.Parameters.Add(dParam);

                    db.ExecuteNonQuery(dbCommand, transaction);
                }
            }
            catch (Exception ex)
            {
                throw (ex);
            }
            return true;
        }
        /*--------------------------------------------------------------------------------------------------*/
        public bool AddUpdateUserNameHostGroupJunction(Database db, DbTransaction transaction, string strHostName, string strHostGroupName, string strHostGroupNameHidden)
        {
            // Host version of the ID-based membership reconciliation: group names become
            // HostGroupId values (0 for none or unknown), and the two IDs choose a move, delete,
            // add or no-op in tblUserNameHostGroup keyed by strHostName.
            string strQuery = string.Empty;

            int iGroupId = 0;
            int iGroupIdHidden = 0;

            DbCommand dbCommand;
            DbParameter dParam;

            // "None" skips the lookup and leaves iGroupId at 0. An unmatched name also ends up as
            // 0, because Convert.ToInt32 turns a null scalar into 0.
            if (strHostGroupName != "None")
            {
                strQuery = "SELECT HostGroupId FROM tblHostGroups WHERE HostGroupName=@HostGroupName";
                dbCommand = db.GetSqlStringCommand(strQuery);
                dParam = dbCommand.CreateParameter();
                dParam.DbType = DbType.String;
                dParam.ParameterName = "@HostGroupName";
                dParam.Value = strHostGroupName;
                dbCommand.Parameters.Add(dParam);
                iGroupId = Convert.ToInt32(db.ExecuteScalar(dbCommand, transaction));
            }

            if (strHostGroupNameHidden != string.Empty)
            {
                strQuery = "SELECT HostGroupId FROM tblHostGroups WHERE HostGroupName=@HostGroupName";
                dbCommand = db.GetSqlStringCommand(strQuery);
                dParam = dbCommand.CreateParameter();
                dParam.DbType = DbType.String;
                dParam.ParameterName = "@HostGroupName";
                dParam.Value = strHostGroupNameHidden;
                dbCommand.Parameters.Add(dParam);
                iGroupIdHidden = Convert.ToInt32(db.ExecuteScalar(dbCommand, transaction));
            }

            try
            {
                // Different non-zero IDs move the membership, while equal IDs fall through every
                // branch to return true.
                if (iGroupId != 0 && iGroupIdHidden != 0 && iGroupId != iGroupIdHidden)
                {
                    strQuery = "SELECT Count(HostName) FROM tblUserNameHostGroup WHERE HostName=@HostName AND HostGroupId=@GroupId";
                    strQuery = SetLanguageToQuery(db, strQuery);

                    dbCommand = db.GetSqlStringCommand(strQuery);
                    dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.String;
                    dParam.ParameterName = "@HostName";
                    dParam.Value = strHostName;
                    dbCommand.Parameters.Add(dParam);

                    dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.String;
                    dParam.ParameterName = "@GroupId";
                    dParam.Value = iGroupId;
                    dbCommand.Parameters.Add(dParam);

                    object objRecordExist = db.ExecuteScalar(dbCommand, transaction);

                    // If the host is already in the new group (a non-zero count), nothing is
                    // written.
                    if (objRecordExist.Equals(DBNull.Value) || !objRecordExist.Equals(0))
                    {
                        return true;

                    }

                    // The membership row is matched by the exact strHostName text, so a row stored
                    // under one of the host's address strings is found only when that same string
                    // is passed in.
                    strQuery = "UPDATE tblUserNameHostGroup SET HostName=@HostName,HostGroupId=@GroupId WHERE HostName=@HostName AND HostGroupId=@GroupIdHidden";
                    strQuery = SetLanguageToQuery(db, strQuery);

                    dbCommand = db.GetSqlStringCommand(strQuery);
                    dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.String;
                    dParam.ParameterName = "@HostName";
                    dParam.Value = strHostName;
                    dbCommand.Parameters.Add(dParam);

                    dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.String;
                    dParam.ParameterName = "@GroupId";
                    dParam.Value = iGroupId;
                    dbCommand.Parameters.Add(dParam);

                    dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.String;
                    dParam.ParameterName = "@GroupIdHidden";
                    dParam.Value = iGroupIdHidden;
                    dbCommand.Parameters.Add(dParam);

                    db.ExecuteNonQuery(dbCommand, transaction);
                }
                else if (iGroupId == 0 && iGroupIdHidden != 0) // delete
                {
                    // Group cleared: deletes the host's row for the old group.
                    strQuery = "DELETE FROM tblUserNameHostGroup WHERE HostName=@HostName AND HostGroupId=@GroupIdHidden";
                    strQuery = SetLanguageToQuery(db, strQuery);

                    dbCommand = db.GetSqlStringCommand(strQuery);
                    dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.String;
                    dParam.ParameterName = "@HostName";
                    dParam.Value = strHostName;
                    dbCommand.Parameters.Add(dParam);

                    dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.String;
                    dParam.ParameterName = "@GroupIdHidden";
                    dParam.Value = iGroupIdHidden;
                    dbCommand.Parameters.Add(dParam);

                    db.ExecuteNonQuery(dbCommand, transaction);
                }
                else if (iGroupId != 0 && iGroupIdHidden == 0)
                {
                    // The count decides between adding the pair and rewriting it unchanged.
                    strQuery = "SELECT Count(HostName) FROM tblUserNameHostGroup WHERE HostName=@HostName AND HostGroupId=@GroupId";
                    strQuery = SetLanguageToQuery(db, strQuery);

                    dbCommand = db.GetSqlStringCommand(strQuery);
                    dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.String;
                    dParam.ParameterName = "@HostName";
                    dParam.Value = strHostName;
                    dbCommand.Parameters.Add(dParam);

                    dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.String;
                    dParam.ParameterName = "@GroupId";
                    dParam.Value = iGroupId;
                    dbCommand.Parameters.Add(dParam);

                    object objRecordExist = db.ExecuteScalar(dbCommand, transaction);

                    if (objRecordExist.Equals(DBNull.Value) || objRecordExist.Equals(0))
                    {
                        strQuery = "INSERT INTO tblUserNameHostGroup (HostName,HostGroupId) VALUES(@HostName,@GroupId)";
                    }
                    else
                    {
                        strQuery = "UPDATE tblUserNameHostGroup SET HostName=@HostName,HostGroupId=@GroupId WHERE HostName=@HostName AND HostGroupId=@GroupId";

                    }
                    strQuery = SetLanguageToQuery(db, strQuery);

                    dbCommand = db.GetSqlStringCommand(strQuery);
                    dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.String;
                    dParam.ParameterName = "@HostName";
                    dParam.Value = strHostName;
                    dbCommand.Parameters.Add(dParam);

                    dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.String;
                    dParam.ParameterName = "@GroupId";
                    dParam.Value = iGroupId;
                    dbCommand.Parameters.Add(dParam);

                    db.ExecuteNonQuery(dbCommand, transaction);
                }
                else if (iGroupId == 0 && iGroupIdHidden == 0)
                {
                    // No group before or after, so the method returns true without writing.
                    return true;
                }
            }
            catch (Exception ex)
            {
                throw (ex);
            }
            return true;
        }
        /*--------------------------------------------------------------------------------------------------*/
        public bool DeleteHostName(Database db, DbTransaction transaction, string strHostName)
        {
            // Deletes the host row by name and then the membership rows stored under that same
            // name, both on one transaction.
            bool bResult = false;
            DbCommand dbCommand;
            string strQuery = "DELETE  FROM tblHostDetails WHERE HostName=@HostName";
            strQuery = SetLanguageToQuery(db, strQuery);
            try
            {
                dbCommand = db.GetSqlStringCommand(strQuery);
                DbParameter dParam = dbCommand.CreateParameter();
                dParam.DbType = DbType.String;
                dParam.ParameterName = "@HostName";
                dParam.Value = strHostName;
                dbCommand.Parameters.Add(dParam);

                db.ExecuteNonQuery(dbCommand, transaction);

                strQuery = "DELETE  FROM tblUserNameHostGroup WHERE HostName=@HostName";
                strQuery = SetLanguageToQuery(db, strQuery);

                dbCommand = db.GetSqlStringCommand(strQuery);
                dParam = dbCommand.CreateParameter();
                dParam.DbType = DbType.String;
                dParam.ParameterName = "@HostName";
                dParam.Value = strHostName;
                dbCommand.Parameters.Add(dParam);

                db.ExecuteNonQuery(dbCommand, transaction);
                bResult = true;
            }
            catch (Exception ex)
            {
                throw (ex);
            }

            return bResult;
        }
        /*--------------------------------------------------------------------------------------------------*/
        public bool DeleteHostGroupName(Database db, DbTransaction transaction, string strHostGroupName)
        {
            // Reads HostGroupId before anything is deleted, removes memberships by that ID, then
            // deletes the group row by name. An unknown name resolves to 0 for the membership
            // delete.
            bool bResult = false;
            DbCommand dbCommand;
            string strQuery = "SELECT HostGroupId FROM tblHostGroups WHERE HostGroupName=@HostGroupName";
            strQuery = SetLanguageToQuery(db, strQuery);

            string strDeleteQuery = "DELETE FROM tblUserNameHostGroup WHERE HostGroupId=@GroupId";
            strDeleteQuery = SetLanguageToQuery(db, strDeleteQuery);

            try
            {
                dbCommand = db.GetSqlStringCommand(strQuery);
                DbParameter dParam = dbCommand.CreateParameter();
                dParam.DbType = DbType.String;
                dParam.ParameterName = "@HostGroupName";
                dParam.Value = strHostGroupName;
                dbCommand.Parameters.Add(dParam);
                int intGroupId = Convert.ToInt32(db.ExecuteScalar(dbCommand, transaction));


                dbCommand = db.GetSqlStringCommand(strDeleteQuery);
                dParam = dbCommand.CreateParameter();
                dParam.DbType = DbType.String;
                dParam.ParameterName = "@GroupId";
                dParam.Value = intGroupId;
                dbCommand.Parameters.Add(dParam);

                db.ExecuteNonQuery(dbCommand, transaction);

                // The group row is deleted by name only after its memberships were removed by ID.
                strDeleteQuery = "DELETE FROM tblHostGroups WHERE HostGroupName=@HostGroupName";
                strDeleteQuery = SetLanguageToQuery(db, strDeleteQuery);

                dbCommand = db.GetSqlStringCommand(strDeleteQuery);
                dParam = dbCommand.CreateParameter();
                dParam.DbType = DbType.String;
                dParam.ParameterName = "@HostGroupName";
                dParam.Value = strHostGroupName;
                dbCommand.Parameters.Add(dParam);

                db.ExecuteNonQuery(dbCommand, transaction);
                bResult = true;
            }
            catch (Exception ex)
            {
                throw (ex);
            }

            return bResult;
        }
        /*--------------------------------------------------------------------------------------------------*/
        public bool DeleteHostNameGroupList(Database db, DbTransaction transaction, string strHostName, string strHostGroup)
        {
            // Removes one host/group membership after resolving the group name to its HostGroupId.
            bool bResult = false;
            DbCommand dbCommand;
            string strQuery = "SELECT HostGroupId FROM tblHostGroups WHERE HostGroupName=@HostGroupName";
            strQuery = SetLanguageToQuery(db, strQuery);

            string strDeleteQuery = "DELETE FROM tblUserNameHostGroup WHERE HostName=@HostName AND HostGroupId=@GroupId";
            strDeleteQuery = SetLanguageToQuery(db, strDeleteQuery);

            try
            {
                dbCommand = db.GetSqlStringCommand(strQuery);
                DbParameter dParam = dbCommand.CreateParameter();
                dParam.DbType = DbType.String;
                dParam.ParameterName = "@HostGroupName";
                dParam.Value = strHostGroup;
                dbCommand.Parameters.Add(dParam);
                int intGroupId = Convert.ToInt32(db.ExecuteScalar(dbCommand, transaction));


                dbCommand = db.GetSqlStringCommand(strDeleteQuery);
                dParam = dbCommand.CreateParameter();
                dParam.DbType = DbType.String;
                dParam.ParameterName = "@HostName";
                dParam.Value = strHostName;
                dbCommand.Parameters.Add(dParam);

                dParam = dbCommand.CreateParameter();
                dParam.DbType = DbType.String;
                dParam.ParameterName = "@GroupId";
                dParam.Value = intGroupId;
                dbCommand.Parameters.Add(dParam);

                db.ExecuteNonQuery(dbCommand, transaction);
                bResult = true;
            }
            catch (Exception ex)
            {
                throw (ex);
            }

            return bResult;
        }
        /*--------------------------------------------------------------------------------------------------*/
        public bool AddUpdateUserOptionFileData(Database db, DbTransaction transaction, string strUserName, string strUserGroup)
        {
            // Makes sure a user, a group and the membership between them exist, in one pass on the
            // caller's transaction. Passing strUserName as both the new and the hidden name means
            // an existing user is updated in place and an absent one is inserted.
            bool bResult = false;
            try
            {
                // On the update path, the three description columns are written as empty strings.
                bResult = AddUpdateUserName(db, transaction, strUserName, string.Empty, string.Empty, string.Empty, strUserName);
                // The same name is passed as new and hidden, so an existing group is updated in
                // place with an empty description and MaxLic 0, and its wildcard rename runs from
                // the name to itself.
                bResult = AddUpdateUserGroupName(db, transaction, strUserGroup, string.Empty, 0, strUserGroup);
                // With an empty previous group this reaches the add branch, inserting the
                // membership if it is missing. A strUserGroup of "None" leaves the ID at 0, so
                // nothing is written.
                bResult = AddUpdateUserNameGroupJunction(db, transaction, strUserName, strUserGroup, string.Empty);
            }
            catch (Exception)
            {

                throw;
            }

            // bResult holds whatever the last call returned. Each call returns true or throws, so
            // true is the only value that reaches this line.
            return bResult;
        }
        /*--------------------------------------------------------------------------------------------------*/
        public bool AddUpdateHostOptionFileData(Database db, DbTransaction transaction, string strHostName, string strHostGroup)
        {
            // Host counterpart of the method above: makes sure the host, the host group and the
            // membership exist, in one pass on the caller's transaction.
            bool bResult = false;
            try
            {
                // The hidden name equals the new name and the hidden addresses are empty, so a row
                // matches when its name is strHostName and each address is empty text or NULL. A
                // matching row has its descriptions and addresses set to empty strings; otherwise
                // a new row is inserted.
                bResult = AddUpdateHostName(db, transaction, strHostName, string.Empty, string.Empty, string.Empty, string.Empty, strHostName, string.Empty, string.Empty);
                // The host group is updated in place under its own name (empty description, MaxLic
                // 0) or inserted.
                bResult = AddUpdateUserHostGroupName(db, transaction, strHostGroup, string.Empty, 0, strHostGroup);
                // Adds the host's membership in strHostGroup if it is not there yet.
                bResult = AddUpdateUserNameHostGroupJunction(db, transaction, strHostName, strHostGroup, string.Empty);
            }
            catch (Exception)
            {

                throw;
            }

            return bResult;
        }
        /*--------------------------------------------------------------------------------------------------*/
        public DataSet GetWildcardList(string strItemType)
        {
            // Returns the wildcard rows for one item type. "Host" is widened to every type other
            // than 'Feature', 'Server' and 'User', which includes any 'HostIPv4' and 'HostIPv6'
            // rows.
            try
            {
                string strQuery = string.Empty;
                if (strItemType.Equals("Host"))
                {
                    strQuery = "SELECT ItemType,Wildcard,ItemGroup FROM tblWildcard WHERE ItemType NOT IN('Feature','Server','User') ORDER BY ItemType";
                }
                else
                {
                    // ExecuteDataSet accepts only SQL text, so the type is placed into the string
                    // itself. Doubling each single quote keeps the value inside the quoted
                    // literal; for example, O'X becomes 'O''X'.
                    strQuery = "SELECT ItemType,Wildcard,ItemGroup FROM tblWildcard WHERE ItemType='" + strItemType.Replace("'", "''") + "' ORDER BY ItemType";
                }
                // Both query shapes return ItemType, Wildcard and ItemGroup, ordered by ItemType.
                return ExecuteDataSet(strQuery, "GetWildcardList");
            }
            catch (Exception)
            {
                throw;
            }

        }
        /*--------------------------------------------------------------------------------------------------*/
        public bool AddWildcardFeatureList(Database db, DbTransaction transaction, string strItemType, string strWildcard, string strItemGroup, string strItemGroupHidden,
                                            string strWildcardHidden, string strItemTypeHidden)
        {
            // Edits or adds one wildcard rule, identified by the triple ItemType, Wildcard and
            // ItemGroup. A non-empty strItemGroupHidden marks an edit, with the hidden triple
            // naming the row as it was loaded.
            string strQuery = string.Empty;
            try
            {
                if (strItemGroupHidden != string.Empty)
                {
                    strQuery = "SELECT Count(ItemType) FROM tblWildcard WHERE ItemType=@ItemTypeHidden AND Wildcard=@WildcardHidden AND ItemGroup=@ItemGroupHidden";
                    strQuery = SetLanguageToQuery(db, strQuery);

                    DbCommand dbCommand = db.GetSqlStringCommand(strQuery);
                    DbParameter dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.String;
                    dParam.ParameterName = "@ItemTypeHidden";
                    // An empty hidden item type falls back to the new type. An edit that does not
                    // pass the old type therefore looks for the old wildcard and group under the
                    // current type.
                    if (strItemTypeHidden.Equals(string.Empty))
                    {
                        dParam.Value = strItemType;
                    }
                    else
                    {
                        dParam.Value = strItemTypeHidden;
                    }
                    dbCommand.Parameters.Add(dParam);

                    dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.String;
                    dParam.ParameterName = "@WildcardHidden";
                    dParam.Value = strWildcardHidden;
                    dbCommand.Parameters.Add(dParam);

                    dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.String;
                    dParam.ParameterName = "@ItemGroupHidden";
                    dParam.Value = strItemGroupHidden;
                    dbCommand.Parameters.Add(dParam);

                    object objRecordExist = db.ExecuteScalar(dbCommand, transaction);

                    // A count of zero or DBNull means the old triple is not present, so the new
                    // triple is inserted; otherwise the row matching the old triple is updated to
                    // the new values. Example: old (Feature, a*, G1) edited to (Feature, b*, G1)
                    // rewrites that row's Wildcard.
                    if (objRecordExist.Equals(DBNull.Value) || objRecordExist.Equals(0))
                    {
                        strQuery = "INSERT INTO tblWildcard (ItemType,Wildcard,ItemGroup) VALUES(@ItemType,@Wildcard,@ItemGroup)";
                        strQuery = SetLanguageToQuery(db, strQuery);

                        dbCommand = db.GetSqlStringCommand(strQuery);
                        dParam = dbCommand.CreateParameter();
                        dParam.DbType = DbType.String;
                        dParam.ParameterName = "@ItemType";
                        dParam.Value = strItemType;
                        dbCommand.Parameters.Add(dParam);

                        dParam = dbCommand.CreateParameter();
                        dParam.DbType = DbType.String;
                        dParam.ParameterName = "@Wildcard";
                        dParam.Value = strWildcard;
                        dbCommand.Parameters.Add(dParam);

                        dParam = dbCommand.CreateParameter();
                        dParam.DbType = DbType.String;
                        dParam.ParameterName = "@ItemGroup";
                        dParam.Value = strItemGroup;
                        dbCommand.Parameters.Add(dParam);
                    }
                    else
                    {
                        // The UPDATE uses the same old-triple WHERE as the count, including the
                        // item type fallback, so it targets the row the count found.
                        strQuery = "UPDATE tblWildcard SET ItemType=@ItemType,Wildcard=@Wildcard,"
                                  + "ItemGroup=@ItemGroup WHERE ItemType=@ItemTypeHidden AND Wildcard=@WildcardHidden AND ItemGroup=@ItemGroupHidden";
                        strQuery = SetLanguageToQuery(db, strQuery);

                        dbCommand = db.GetSqlStringCommand(strQuery);
                        dParam = dbCommand.CreateParameter();
                        dParam.DbType = DbType.String;
                        dParam.ParameterName = "@ItemType";
                        dParam.Value = strItemType;
                        dbCommand.Parameters.Add(dParam);

                        dParam = dbCommand.CreateParameter();
                        dParam.DbType = DbType.String;
                        dParam.ParameterName = "@Wildcard";
                        dParam.Value = strWildcard;
                        dbCommand.Parameters.Add(dParam);

                        dParam = dbCommand.CreateParameter();
                        dParam.DbType = DbType.String;
                        dParam.ParameterName = "@ItemGroup";
                        dParam.Value = strItemGroup;
                        dbCommand.Parameters.Add(dParam);

                        dParam = dbCommand.CreateParameter();
                        dParam.DbType = DbType.String;
                        dParam.ParameterName = "@ItemTypeHidden";
                        if (strItemTypeHidden.Equals(string.Empty))
                        {
                            dParam.Value = strItemType;
                        }
                        else
                        {
                            dParam.Value = strItemTypeHidden;
                        }
                        dbCommand.Parameters.Add(dParam);

                        dParam = dbCommand.CreateParameter();
                        dParam.DbType = DbType.String;
                        dParam.ParameterName = "@WildcardHidden";
                        dParam.Value = strWildcardHidden;
                        dbCommand.Parameters.Add(dParam);

                        dParam = dbCommand.CreateParameter();
                        dParam.DbType = DbType.String;
                        dParam.ParameterName = "@ItemGroupHidden";
                        dParam.Value = strItemGroupHidden;
                        dbCommand.Parameters.Add(dParam);
                    }

                    // A single execute serves both branches, because each branch left its own
                    // command in dbCommand.
                    db.ExecuteNonQuery(dbCommand, transaction);
                }
                else // new data
                {

                    // With no hidden group, the new rule is inserted without checking for an
                    // identical one.
                    strQuery = "INSERT INTO tblWildcard (ItemType,Wildcard,ItemGroup) VALUES(@ItemType,@Wildcard,@ItemGroup)";

                    strQuery = SetLanguageToQuery(db, strQuery);

                    DbCommand dbCommand = db.GetSqlStringCommand(strQuery);
                    DbParameter dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.String;
                    dParam.ParameterName = "@ItemType";
                    dParam.Value = strItemType;
                    dbCommand.Parameters.Add(dParam);

                    dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.String;
                    dParam.ParameterName = "@Wildcard";
                    dParam.Value = strWildcard;
                    dbCommand.Parameters.Add(dParam);

                    dParam = dbCommand.CreateParameter();
                    dParam.DbType = DbType.String;
                    dParam.ParameterName = "@ItemGroup";
                    dParam.Value = strItemGroup;
                    dbCommand.Parameters.Add(dParam);

                    db.ExecuteNonQuery(dbCommand, transaction);
                }
            }
            catch (Exception ex)
            {
                throw (ex);
            }

            return true;
        }
        /*--------------------------------------------------------------------------------------------------*/
        public bool DeleteWildcardFeatureList(Database db, DbTransaction transaction, string strItemType, string strWildcard, string strItemGroup)
        {
            // Deletes the rule rows that match all three values; rows that differ in any one of
            // them remain.
            bool bResult = false;
            DbCommand dbCommand;
            DbParameter dParam;
            string strQuery = "DELETE FROM tblWildcard WHERE ItemType=@ItemType AND Wildcard=@Wildcard AND ItemGroup=@ItemGroup";
            strQuery = SetLanguageToQuery(db, strQuery);
            try
            {
                dbCommand = db.GetSqlStringCommand(strQuery);
                dParam = dbCommand.CreateParameter();
                dParam.DbType = DbType.String;
                dParam.ParameterName = "@ItemType";
                dParam.Value = strItemType;
                dbCommand.Parameters.Add(dParam);

                dParam = dbCommand.CreateParameter();
                dParam.DbType = DbType.String;
                dParam.ParameterName = "@Wildcard";
                dParam.Value = strWildcard;
                dbCommand.Parameters.Add(dParam);

                dParam = dbCommand.CreateParameter();
                dParam.DbType = DbType.String;
                dParam.ParameterName = "@ItemGroup";
                dParam.Value = strItemGroup;
                dbCommand.Parameters.Add(dParam);
                db.ExecuteNonQuery(dbCommand, transaction);
                bResult = true;
            }
            catch (Exception ex)
            {
                throw (ex);
            }

            return bResult;
        }
        /*----------------------------------------------------------------------------------------------------------*/
        private DataSet ExecuteDataSet(string strQuery, string strMethodName)
        {
            // Shared read path for the list methods. It creates a Database from the default
            // configuration on every call, prefixes the language statement for non-OleDb providers
            // and returns the DataSet, without joining any caller's transaction.
            DataSet dsResult = null;
            DbCommand dbCommand;

            // CreateDatabase with no name uses the default database entry of the Enterprise
            // Library configuration. Because the Database is created here, the read is independent
            // of the Database objects the write methods receive.
            Database DB = DatabaseFactory.CreateDatabase();
            string strLanguageQuery = string.Empty;

            try
            {
                // Provider detection compares the factory's ToString text with the full type name
                // of the OleDb factory. Any other factory, SqlClient included, gets the prefix.
                if (DB.DbProviderFactory.ToString().Equals("System.Data.OleDb.OleDbFactory"))
                {
                    strLanguageQuery = string.Empty;
                }
                else
                {
                    strLanguageQuery = "SET LANGUAGE us_english; ";
                }

                // The prefix and the query are sent as one batch, so the language setting is in
                // force when the SELECT runs.
                strQuery = strLanguageQuery + strQuery;
                dbCommand = DB.GetSqlStringCommand(strQuery);
                // A timeout of 0 lets the command wait for its result without a time limit.
                dbCommand.CommandTimeout = 0;
                dsResult = DB.ExecuteDataSet(dbCommand);
            }
            catch (Exception ex)
            {
                throw (ex);
            }

            return dsResult;
        }
        /// <summary>
        /// Prepends "SET LANGUAGE us_english; " unless the Database's factory reports itself as the
        /// OleDb factory, so on SQL Server each batch runs under the us_english language setting,
        /// which governs date interpretation and message text. Callers must keep the returned
        /// string, because the string passed in is not changed.
        /// </summary>
        private string SetLanguageToQuery(Database DB, string strQuery)
        {
            if (!DB.DbProviderFactory.ToString().Equals("System.Data.OleDb.OleDbFactory"))
            {
                /*Setting language sql sever*/
                strQuery = "SET LANGUAGE us_english; " + strQuery;
            }

            return strQuery;
        }
    }
}
