/*
 * Holds SQL Server connection data as it appears in the settings XML. SqlServer carries server,
 * database, login mode, timeout and credentials, and ManagementConfiguration adds a Name attribute
 * and a run-time id. Credentials are kept encrypted in the serialized properties and are exposed
 * in plain text only through the wrappers that XmlSerializer ignores.
 */
using System;
using System.Xml;
using System.Xml.Serialization;
using CynoDor.Contracts;
using CynoDor.Shared.Error;
using CynoDor.Shared.Tools;

namespace CynoDor.Project.Contracts.Config
{
    [XmlRoot("SQL-Server")]
    public class SqlServer
    {
        [XmlIgnore] public const string DefaultName = "Standard";

        [XmlElement("Server")]
        public string Server { get; set; }

        [XmlElement("Database")]
        public string Database { get; set; }

        [XmlElement("IntegratedSecurity")]
        public bool IntegratedSecurity { get; set; }

        [XmlElement("ConnectTimeout")]
        public int ConnectTimeout { get; set; }

        [XmlElement("SqlUserName")]
        public string XmlSqlUserName { get; set; }

        [XmlElement("SqlUserPassword")]
        public string XmlSqlUserPassword { get; set; }

        /// <summary>
        /// Reading decrypts and writing encrypts through Security, so the serialized element
        /// receives the encrypted form.
        /// </summary>
        [XmlIgnore]
        public string SqlUserName
        {
            get => Security.DecryptDbms(XmlSqlUserName);
            set => XmlSqlUserName = Security.EncryptDbms(value);
        }

        [XmlIgnore]
        public string SqlUserPassword
        {
            get => Security.DecryptDbms(XmlSqlUserPassword);
            set => XmlSqlUserPassword = Security.EncryptDbms(value);
        }

        /// <summary>
        /// "new" hides object.ToString, so "Standard" is returned only through a SqlServer-typed
        /// reference; string formatting and object-typed calls still use the default.
        /// </summary>
        public new string ToString()
        {
            return DefaultName;
        }
    }

    [XmlRoot("ManagementConfiguration")]
    public class ManagementConfiguration : SqlServer
    {
        [XmlAttribute("Name")]
        public string Name { get; set; }

        [XmlIgnore] private Guid _configId;

        [XmlIgnore]
        public Guid ConfigId
        {
            get
            {
                // The id is not serialized, so each loaded or copied instance gets a fresh Guid on
                // first read.
                if (_configId.Equals(Guid.Empty))
                    _configId = Guid.NewGuid();
                return _configId;
            }
            set => _configId = value;
        }

        public static ManagementConfiguration FromSqlServer(SqlServer sql, string name)
        {
            if (sql == null)
                return null;
            // Credentials are copied through the decrypting getters and encrypting setters, not as
            // the stored text.
            return new ManagementConfiguration
            {
                Name = name,
                Server = sql.Server,
                Database = sql.Database,
                IntegratedSecurity = sql.IntegratedSecurity,
                ConnectTimeout = sql.ConnectTimeout,
                SqlUserName = sql.SqlUserName,
                SqlUserPassword = sql.SqlUserPassword
            };
        }

        public new string ToString()
        {
            return Name;
        }
    }
}
