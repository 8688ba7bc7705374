/*
 * Holds PostgreSQL connection settings for IDbSettings. Host, database and credentials are plain
 * read-only properties, while schema and port are kept as named parameters through SetParameter
 * and GetParameter. GetHashCode combines every setting, and AutoId exposes that hash, so two
 * instances with equal values share an AutoId.
 */
using CynoDor.Contracts.Data;
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;

namespace CynoDor.Data.PostgreSQL
{
    [ComVisible(false)]
    public class PgSettings : IDbSettings
    {
        public PgSettings(string host, int port, string username, string password, string database, string schema)
        {
            Server = host;
            Database = database;
            UserName = username;
            Password = password;
            AdditionalParameters = new List<IDbSettings.DbParameter>();

            Port = port;
            Schema = schema;
            IntegratedSecurity = false;
        }

        public string Server { get; }
        public string Database { get; }
        public string UserName { get; }
        public string Password { get; }
        public bool IntegratedSecurity { get; }

        public string Schema
        {
            get
            {
                return this.GetParameter("schema");
            }
            private set
            {
                this.SetParameter("schema", value);
            }
        }

        /// <summary>
        /// Stored as text under "port"; reading converts it back to an integer, with 5432,
        /// PostgreSQL's standard port, passed to ConvertTo as the fallback.
        /// </summary>
        public int Port
        {
            get
            {
                return this.GetParameter("port").ConvertTo<int>(5432);
            }
            private set
            {
                this.SetParameter("port", value.ToString());
            }
        }

        public List<IDbSettings.DbParameter> AdditionalParameters { get; }

        public int AutoId => GetHashCode();

        /// <summary>
        /// Each step widens the low 32 bits of the previous result, multiplies by 23 in 64-bit
        /// arithmetic and adds the next field's hash, starting from 17. Server, UserName, Password
        /// and Database must be non-null or hashing throws.
        /// </summary>
        public override int GetHashCode()
        {
            unchecked
            {
                HashCodeNoOverflow hashCode = new HashCodeNoOverflow { Int32 = 17 };
                hashCode.Int64 = Convert.ToInt64(hashCode.Int32) * 23 + Server.GetHashCode();
                hashCode.Int64 = Convert.ToInt64(hashCode.Int32) * 23 + Port.GetHashCode();
                hashCode.Int64 = Convert.ToInt64(hashCode.Int32) * 23 + UserName.GetHashCode();
                hashCode.Int64 = Convert.ToInt64(hashCode.Int32) * 23 + Password.GetHashCode();
                hashCode.Int64 = Convert.ToInt64(hashCode.Int32) * 23 + IntegratedSecurity.GetHashCode();
                hashCode.Int64 = Convert.ToInt64(hashCode.Int32) * 23 + Database.GetHashCode();
                hashCode.Int64 = Convert.ToInt64(hashCode.Int32) * 23 + Schema.GetHashCode();
                return Math.Abs(hashCode.Int32);
            }
        }

        /// <summary>
        /// Int32 overlays the first four bytes of Int64, which on little-endian hardware are its
        /// low 32 bits, so reading Int32 after writing Int64 truncates each sum without an overflow
        /// check.
        /// </summary>
        [StructLayout(LayoutKind.Explicit)]
        private struct HashCodeNoOverflow
        {
            [FieldOffset(0)]
            public long Int64;

            [FieldOffset(0)]
            public int Int32;
        }
    }
}
