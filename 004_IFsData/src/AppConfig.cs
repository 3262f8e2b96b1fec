/*
 * Helpers that read connection strings from the executing assembly's own configuration file and
 * turn a connection string's Data Source into a file path.
 */
using System;
using System.Reflection;
using System.Configuration;
using System.Data.Odbc;

namespace IFs.Data
{
    class AppConfig
    {
        public static ConnectionStringSettingsCollection ConnectionStrings
        {
            get
            {
                // CodeBase is a file URI, and LocalPath turns it into a plain path; the file is
                // reopened on every get.
                var uriPath = new Uri(Assembly.GetExecutingAssembly().GetName().CodeBase);
                var config = ConfigurationManager.OpenExeConfiguration(uriPath.LocalPath);
                var section = config.GetSection("connectionStrings") as ConnectionStringsSection;

                return section.ConnectionStrings;
            }
        }

        public static string GetFilePathFromConnectionString(string connectionString)
        {
            var builder = new OdbcConnectionStringBuilder();

            builder.ConnectionString = connectionString;

            var dataSource = builder["Data Source"] as string;
            var dataDir = AppDomain.CurrentDomain.GetData("DataDirectory") as string;

            if (dataDir != null)
            {
                // With DataDirectory "/data", "|DataDirectory|/x.db" becomes "/data/x.db"; without
                // it the token stays.
                dataSource = dataSource.Replace("|DataDirectory|", dataDir);
            }

            return dataSource;
        }
    }
}
