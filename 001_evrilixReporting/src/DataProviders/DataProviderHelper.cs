/*
 * Static helpers shared by the data providers. They find the System.Data.SQLite connection type at
 * run time, walk table relations upward to collect parent table names, write a schema table to the
 * debug log, and cancel a command while ignoring the errors providers raise when they cannot
 * cancel. None of them keep state; each works only on what it is passed.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Reflection;
using System.Text;

namespace evrilix.Reporting.DataProviders
{
    internal static class DataProviderHelper
    {
        private const string SQLiteConnectionTypeName = "System.Data.SQLite.SQLiteConnection";

        /// <summary>Finds the ADO.NET SQLite connection type (System.Data.SQLite), loaded or loadable by the process.</summary>
        public static Type GetSQLiteConnectionType()
        {
            // Assemblies already loaded are searched first, so a copy of the provider loaded from
            // any path is reused before the loader is asked for it by its simple name.
            foreach (Assembly assembly in AppDomain.CurrentDomain.GetAssemblies())
            {
                Type loaded = assembly.GetType(SQLiteConnectionTypeName, false);
                if (loaded != null)
                {
                    return loaded;
                }
            }
            // Only IO and bad-image failures are caught and logged, and any other load error
            // propagates. A loaded assembly that lacks the type falls through to the same
            // exception as a missing one.
            try
            {
                Type type = Assembly.Load("System.Data.SQLite").GetType(SQLiteConnectionTypeName, false);
                if (type != null)
                {
                    return type;
                }
            }
            catch (Exception ex) when (ex is System.IO.IOException || ex is BadImageFormatException)
            {
                LoggingHelper.LlCoreDebugOutputLogger.Warn(LogCategory.DataProvider, "System.Data.SQLite could not be loaded: {0}", ex.Message);
            }
            throw new ListLabelException("The SQLite ADO.NET provider (System.Data.SQLite) could not be found. Make sure System.Data.SQLite.dll is available to the application.");
        }

        /// <summary>Adds the names of all parent tables of <paramref name="tableName"/> (with <paramref name="directParentsOnly"/> only the direct ones).</summary>
        public static void GetParentTableNames(IDataProvider provider, string tableName, ref HashSet<string> tableNames, bool directParentsOnly)
        {
            if (provider.Relations == null)
            {
                return;
            }
            foreach (ITableRelation relation in provider.Relations)
            {
                // HashSet.Add returns false for a name already collected, which skips duplicates
                // and also stops the recursion, so cyclic relations end. Example: with relations
                // A→B and B→C, a call for C without directParentsOnly adds B, recurses on B and
                // adds A. The ref set belongs to the caller and keeps growing across calls.
                if (relation.ChildTableName == tableName && tableNames.Add(relation.ParentTableName) && !directParentsOnly)
                {
                    GetParentTableNames(provider, relation.ParentTableName, ref tableNames, false);
                }
            }
        }

        /// <summary>Writes the columns and rows of a schema table to the debug log.</summary>
        public static void LogDataTableStructure(ILlLogger logger, DataTable table)
        {
            // The level check comes first, so the string building and the per-row loop run only
            // when debug output for data providers is wanted.
            if (logger == null || table == null || !logger.WantOutput(LogLevels.Debug, LogCategory.DataProvider))
            {
                return;
            }
            var line = new StringBuilder();
            foreach (DataColumn column in table.Columns)
            {
                line.Append(column.ColumnName).Append(" | ");
            }
            logger.Debug(LogCategory.DataProvider, "Table '{0}': {1}", table.TableName, line.ToString());
            foreach (DataRow row in table.Rows)
            {
                // Convert.ToString turns null and DBNull into empty text, so those cells show as
                // nothing between the separators.
                logger.Debug(LogCategory.DataProvider, "   {0}", string.Join(" | ", Array.ConvertAll(row.ItemArray, v => Convert.ToString(v))));
            }
        }
    }

    internal static class DataProviderExtensionFunctions
    {
        /// <summary>Cancels a command; providers that cannot cancel (or whose command is already done) are ignored.</summary>
        public static void SafeCancel(this IDbCommand command)
        {
            try
            {
                // Only the listed exception kinds are logged and ignored; anything else thrown by
                // Cancel still reaches the caller.
                command.Cancel();
            }
            catch (Exception ex) when (ex is NotSupportedException || ex is NotImplementedException || ex is InvalidOperationException || ex is System.Data.Common.DbException)
            {
                LoggingHelper.LlCoreDebugOutputLogger.Debug(LogCategory.DataProvider, "Cancel of the command failed: {0}", ex.Message);
            }
        }
    }
}
