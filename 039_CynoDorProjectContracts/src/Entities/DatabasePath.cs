namespace CynoDor.Project.Contracts.Entities
{
    using System;
    using System.CodeDom.Compiler;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.ComponentModel.DataAnnotations.Schema;
    using System.Linq;
    using CynoDor.Contracts.Data;
    using CynoDor.Contracts.Gis;
    using CynoDor.Project.Contracts.Attributes;
    using CynoDor.Project.Contracts.Enums;
    using CynoDor.Shared.Tools;
    using TableType = CynoDor.Contracts.Gis.IGis.TableType;
    using DbParameter = CynoDor.Contracts.Data.IDbSettings.DbParameter;

    [GeneratedCode("EF.Reverse.POCO.Generator", "2.37.4.0")]
    public class DatabasePath : INotifyPropertyChanged
    {
        #region Sub Class
        private Guid _id = System.Guid.NewGuid(); // DatabasePath Id Primary Key

        #endregion

        #region Constructor
        public DatabasePath()
        {
            this.Tables = new List<Table>();
        }

        #endregion
        #region INotifyPropertyChanged

        public event PropertyChangedEventHandler PropertyChanged;

        #endregion
        #region Public Properties

        public Guid Id { get { return _id; } set { _id = value; } }

        public string Name { get; set; }
        public string ServerName { get; set; }

        public string DatabaseName { get; set; }
        public string DSN { get; set; }

        public string UserName { get; set; }
        public string Password { get; set; }

        public string Type { get; set; }

        public string Description { get; set; }
        public string MetaData { get; set; }

        public string CreatedBy { get; private set; }

        public Nullable<DateTime> CreatedDate { get; private set; }
        public string ChangedBy { get; private set; }
        public Nullable<DateTime> ChangedDate { get; private set; }

        public virtual ICollection<Table> Tables { get; }

        #endregion
        #region Public NotMapped Property

        [NotMapped]
        public TableType DatabaseType
        {
            get
            {
                switch(this.Type)
                {
                    case "1":
                        return TableType.AccessDb;
                    case "2":
                        return TableType.Oracle;
                    case "3":
                        return TableType.ArcInfo;
                    default:
                        return TableType.AccessDb;
                }
            }
            set
            {
                if (this.DatabaseType == value)
                    return;

                switch (value)
                {
                    case TableType.AccessDb:
                        this.Type = "1";
                        break;
                    case TableType.Oracle:
                        this.Type = "2";
                        break;
                    case TableType.ArcInfo:
                        this.Type = "3";
                        break;
                }
            }
        }

        [NotMapped]
		public string PasswordDecrypt
        {
            get
            {
                return (!string.IsNullOrEmpty(Password)) ? Shared.Tools.Security.DecryptDbms(Password) : Password;
            }

            set
            {
                if (string.Equals(this.PasswordDecrypt, value, StringComparison.Ordinal))
                    return;

                this.Password = (string.IsNullOrEmpty(value)) ? value : Shared.Tools.Security.EncryptDbms(value);
            }
        }

        [NotMapped]
        public int OdbcClientVersion
        {
            get
            {
                var defaultValue = DatabasePathMetaDataKey.OdbcClientVersion.GetEnumAttribute<MetaDataAttribute>().DefaultValue;
                return this.GetParameter("OdbcClientVersion", defaultValue).ConvertToInt(-1);
            }

            set
            {
                if (this.OdbcClientVersion == value)
                    return;

                this.SetParameter("OdbcClientVersion", value.ToString());
            }
        }
        
        [NotMapped]
        public bool IntegratedSecurity
        {
            get
            {
                return (this.UserName.IsEmpty() || this.UserName == "/");
            }
            set
            {
                if (this.IntegratedSecurity == value)
                    return;

                if (value == true)
                {
                    switch (this.DatabaseType)
                    {
                        case TableType.AccessDb:
                            this.UserName = "";
                            this.PasswordDecrypt = "";
                            break;
                        case TableType.Oracle:
                            this.UserName = "/";
                            this.PasswordDecrypt = "";
                            break;
                    }
                }
            }
        }

        [NotMapped]
        public string Schema
        {
            get
            {
                var defaultValue = DatabasePathMetaDataKey.Schema.GetEnumAttribute<MetaDataAttribute>().DefaultValue;
                return this.GetParameter(DatabasePathMetaDataKey.Schema.ToString(), defaultValue);
            }
            set
            {
                if (string.Equals(this.Schema, value, StringComparison.Ordinal))
                    return;

                this.SetParameter(DatabasePathMetaDataKey.Schema.ToString(), value);
            }
        }

        [NotMapped]
        public bool Direct
        {
            get
            {
                var defaultValue = DatabasePathMetaDataKey.Direct.GetEnumAttribute<MetaDataAttribute>().DefaultValue;
                return this.GetParameter(DatabasePathMetaDataKey.Direct.ToString(), "").ConvertTo<string>(defaultValue).ConvertToBoolean();
            }
            set
            {
                if (this.Direct == value)
                    return;

                this.SetParameter(DatabasePathMetaDataKey.Direct.ToString(), value.ToString());
            }
        }

        [NotMapped]
        public int Port
        {
            get
            {
                var defaultValue = DatabasePathMetaDataKey.Port.GetEnumAttribute<MetaDataAttribute>().DefaultValue;
                return this.GetParameter(DatabasePathMetaDataKey.Port.ToString(), defaultValue).ConvertToInt(-1);
            }
            set
            {
                if (this.Port == value)
                    return;

                this.SetParameter(DatabasePathMetaDataKey.Port.ToString(), value.ToString());
            }
        }

        private List<DbParameter> _additionalSettings;
        private readonly object _messagesLock = new object();

        [NotMapped]
        public List<DbParameter> AdditionalParameters
        {
            get
            {
                lock (_messagesLock)
                {
                    if (this._additionalSettings.IsNull())
                    {
                        _additionalSettings = new List<DbParameter>();

                        if (this.MetaData.IsNotEmpty())
                        {
                            var parameters = this.MetaData.Split(';').Select(str1 => new
                            {
                                str1,
                                str2 = str1.Split('=')
                            }).Where(c => c.str2.Length == 2).Select(c => c.str2);

                            foreach (var param in parameters)
                            {
                                _additionalSettings.AddUnique(new DbParameter(param[0], param[1]));
                            }
                        }
                    }
                }

                return _additionalSettings;
            }
        }

        #endregion
        #region Keep Backward Compatibility

        [NotMapped] // Obsolete
        public string Server
        {
            get { return ServerName; }
        }

        [NotMapped] // Obsolete
        public string Database
        {
            get { return DatabaseName; }
        }

        #endregion

        #region Functions

        private string GetParameter(string name, string defaultValue = "")
        {
            if (this.AdditionalParameters == null || AdditionalParameters.Count == 0)
                return defaultValue;

            var param = AdditionalParameters.FirstOrDefault(ap => ap.Name.Equals(name, StringComparison.CurrentCultureIgnoreCase));
            if (param == null)
                return defaultValue;

            return param.Value;
        }

        private void SetParameter(string name, string value)
        {
            var param = AdditionalParameters.FirstOrDefault(ap => ap.Name.Equals(name, StringComparison.CurrentCultureIgnoreCase));
            if (param == null)
            {
                AdditionalParameters.Add(new DbParameter(name, value));
            }
            else
            {
                param.Value = value;
            }

            this.MetaData = string.Join(";", AdditionalParameters.Select(ap => ap.Name + "=" + ap.Value));
        }

        #endregion
    }
}
