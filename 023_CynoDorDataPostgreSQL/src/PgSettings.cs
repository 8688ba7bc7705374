/*
 * Holds the connection settings for one PostgreSQL database and derives a numeric identity from
 * them. Server, Database, UserName and Password are fixed at construction. Port and Schema are
 * read and written through GetParameter and SetParameter instead of backing fields. GetHashCode
 * folds all seven values into one int, which AutoId exposes.
 */
using System;
using System.Collections.Generic;
using CynoDor.Contracts.Data;
using static CynoDor.Contracts.Data.IDbSettings;

namespace CynoDor.Data.PostgreSQL
{
    public class PgSettings : IDbSettings
    {
        public PgSettings(string host, int port, string username, string password, string database, string schema)
        {
            Server = host;
            Database = database;
            UserName = username;
            Password = password;
            // The list is created before Port and Schema are assigned below; their setters go
            // through SetParameter.
            AdditionalParameters = new List<DbParameter>();
            Port = port;
            Schema = schema;
            // Fixed to false here, and IntegratedSecurity has no setter.
            IntegratedSecurity = false;
        }

        public string Server { get;}
        public string Database { get;}
        public string UserName { get;}
        public string Password { get;}
        public bool IntegratedSecurity { get;}
        public string Schema { get => this.GetParameter("schema"); private set => this.SetParameter("schema", value); }
        /// <summary>
        /// The stored value is a string, so each read converts it back, passing PostgreSQL's
        /// standard port 5432 to ConvertTo.
        /// </summary>
        public int Port { get => this.GetParameter("port").ConvertTo(5432); private set => this.SetParameter("port", value.ToString()); }

        public List<DbParameter> AdditionalParameters { get;  }
        /// <summary>
        /// Instances with identical settings give the same AutoId, since it is simply the hash
        /// below.
        /// </summary>
        public int AutoId => GetHashCode();

        /// <summary>
        /// Int64 and Int32 overlap at offset 0, so on little-endian hardware Int32 reads the low 32
        /// bits of Int64.
        /// </summary>
        [System.Runtime.InteropServices.StructLayout(System.Runtime.InteropServices.LayoutKind.Explicit)]
        private struct HashCodeNoOverflow
        {
            [System.Runtime.InteropServices.FieldOffset(0)]
            public long Int64;

            [System.Runtime.InteropServices.FieldOffset(0)]
            public int Int32;
        }

        public override int GetHashCode()
        {
            HashCodeNoOverflow hash = new HashCodeNoOverflow { Int32 = 17 };
            // Each step multiplies in long and stores the result, and the next step reads back
            // only the low 32 bits, so values wrap without an overflow exception. For example, 23
            // × 2,000,000,000 = 46,000,000,000, whose low 32 bits read as -1,244,640,256.
            hash.Int64 = (long)hash.Int32 * 23 + Server.GetHashCode();            
            hash.Int64 = (long)hash.Int32 * 23 + Port.GetHashCode();
            hash.Int64 = (long)hash.Int32 * 23 + UserName.GetHashCode();
            hash.Int64 = (long)hash.Int32 * 23 + Password.GetHashCode();
            hash.Int64 = (long)hash.Int32 * 23 + IntegratedSecurity.GetHashCode();
            hash.Int64 = (long)hash.Int32 * 23 + Database.GetHashCode();
            hash.Int64 = (long)hash.Int32 * 23 + Schema.GetHashCode();
            return Math.Abs(hash.Int32);
        }
    }
}
