// Stand-in for Microsoft.Practices.EnterpriseLibrary.Data.DatabaseFactory: opens the default database named by the
// running program's config file (dataConfiguration/@defaultDatabase, that connection string and its providerName).
using System;
using System.Configuration;
using System.Data.Common;
using System.IO;
using System.Xml;

namespace Microsoft.Practices.EnterpriseLibrary.Data
{
    public static class DatabaseFactory
    {
        /// <summary>The default database of the AppDomain's config file, read afresh on every call.</summary>
        public static Database CreateDatabase()
        {
            string file = AppDomain.CurrentDomain.SetupInformation.ConfigurationFile;
            if (file == null || !File.Exists(file))
                throw new ConfigurationErrorsException("Configuration file not found: " + file);
            var doc = new XmlDocument();
            doc.Load(file);
            var dataConfiguration = doc.SelectSingleNode("/configuration/dataConfiguration") as XmlElement;
            string name = dataConfiguration == null ? "" : dataConfiguration.GetAttribute("defaultDatabase");
            if (name.Length == 0)
                throw new ConfigurationErrorsException("No dataConfiguration/@defaultDatabase in " + file);
            XmlElement entry = null;
            foreach (XmlNode node in doc.SelectNodes("/configuration/connectionStrings/add"))
                if (((XmlElement)node).GetAttribute("name") == name) entry = (XmlElement)node;
            if (entry == null)
                throw new ConfigurationErrorsException("The connection string \"" + name + "\" is not in " + file);
            string provider = entry.GetAttribute("providerName");
            if (provider.Length == 0) provider = "System.Data.SqlClient";
            return new ProviderDatabase(entry.GetAttribute("connectionString"), DbProviderFactories.GetFactory(provider));
        }
    }
}
