/*
 * Holds Oracle connection settings and turns them into a Devart connection string. Server, user,
 * password and integrated security live in fields set by the constructors, while SID, schema,
 * unicode, direct mode and timeout live as named entries in the additional-parameter list, read
 * and written through GetParameter and SetParameter. GetConnString combines both into an
 * OracleConnectionStringBuilder. The hash, and so AutoId, mixes server, schema, credentials and
 * direct mode.
 */
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using CynoDor.Contracts.Data;
using CynoDor.GlobalObjects.Tools.Extensions;
using Microsoft.VisualBasic.CompilerServices;

namespace CynoDor.Data.Oracle;

[ComVisible(false)]
public class OraSettings : IDbSettings
{
    private string _Server;
    private readonly string _dataSource;
    private string _UserName;
    private string _Password;
    private bool _IntegratedSecurity;
    private List<IDbSettings.DbParameter> _AdditionalParameters;

    #region Contructors

    private OraSettings()
    {
        // Seeds unicode "True", direct "False" and an empty sid before the public constructors
        // run, since those properties store into this list; schema and connectiontimeout are not
        // seeded.
        _AdditionalParameters = new List<IDbSettings.DbParameter>
        {
            BoolParameter("unicode", true),
            BoolParameter("direct", false),
            new("sid", "")
        };
        return;
        // bool.ToString yields "True" or "False", the text the Unicode and Direct getters convert
        // back.
        IDbSettings.DbParameter BoolParameter(string name, bool value) => new(name, value.ToString());
    }


    /// <summary>
    /// With only a data source, integrated security is used and the data source is the server.
    /// </summary>
    public OraSettings(string? dataSource) : this()
    {
        _dataSource = dataSource;
        _Server = dataSource;
        _IntegratedSecurity = true;
    }

    public OraSettings(string? server, string? user, string? password) : this()
    {
        _Server = server;
        // An empty user or a lone "/" selects OS authentication, which GetConnString sends as user
        // id "/".
        _IntegratedSecurity = user.IsEmpty() || user == "/";
        _UserName = user;
        _Password = password;
        // The SID is the segment after the first slash, cut at its first dot:
        // "dbhost/ORCL.example" gives "ORCL"; a server without a slash gets an empty SID.
        if (server.Contains("/"))
        {
            var strs = server.Split('/');
            Sid = strs[1].Split('.')[0];
        }
        else
        {
            Sid = "";
        }
    }

    public OraSettings(string? dataSource, string? user, string? password, bool direct) : this(dataSource, user, password)
    {
        Direct = direct;
    }

    public OraSettings(string? dataSource, string? user, string? password, bool direct, string? schema) : this(dataSource, user, password, direct)
    {
        Schema = schema;
    }

    #endregion

    #region Properties

    /// <summary>
    ///     Server
    /// </summary>
    public string? Server => _Server;

    /// <summary>
    ///     Datenbankname
    /// </summary>
    public string Database => _dataSource.IsNull() ? "" : _dataSource;

    /// <summary>
    ///     Benutzername für Authentifizieung
    /// </summary>
    public string? UserName => _UserName;

    /// <summary>
    ///     Passwort für Authentifizieung
    /// </summary>
    public string? Password => _Password;

    public string? Sid
    {
        get => this.GetParameter("sid");
        private set => this.SetParameter("sid", value);
    }

    public string? Schema
    {
        get => this.GetParameter("schema");
        private set => this.SetParameter("schema", value);
    }

    public bool Unicode
    {
        get => this.GetParameter("unicode").ConvertTo(true);
        set => this.SetParameter("unicode", value.ToString());
    }

    public bool Direct
    {
        // The fallback passed to ConvertTo is true, while the private constructor seeds "False"
        // for direct.
        get => this.GetParameter("direct").ConvertTo(true);
        private set => this.SetParameter("direct", value.ToString());
    }

    public int ConnectionTimeout
    {
        // No constructor seeds this entry; 15 is the fallback handed to ConvertTo.
        get => this.GetParameter("connectiontimeout").ConvertTo(15);
        set => this.SetParameter("connectiontimeout", value.ToString());
    }

    /// <summary>
    /// Each read builds a new connection from GetConnString, and the caller owns and disposes it.
    /// </summary>
    public Devart.Data.Oracle.OracleConnection OracleConnectionDirect => new(GetConnString());

    #endregion

    #region Methods

    private string GetConnString()
    {
        Devart.Data.Oracle.OracleConnectionStringBuilder builder = new();
        if (IntegratedSecurity)
            builder.UserId = "/";
        else
        {
            builder.UserId = UserName;
            builder.Password = Password;
        }

        // Direct mode passes only the host before the first slash plus the parsed SID, e.g.
        // "dbhost/ORCL.example" becomes Server "dbhost" and Sid "ORCL"; otherwise the whole Server
        // text goes to the builder unchanged.
        if (Direct)
        {
            builder.Direct = true;
            builder.Server = Server.Split('/')[0];
            builder.Sid = Sid;
        }
        else
        {
            builder.Server = Server;
        }

        builder.ConnectionTimeout = ConnectionTimeout;

        return builder.ConnectionString;
    }

    #endregion

    /// <summary>
    ///     Flag, ob integrierte Sicherheit genutzt wird.
    /// </summary>
    public bool IntegratedSecurity => _IntegratedSecurity;

    /// <summary>
    ///     Auflistung weiterer Parameter
    /// </summary>
    public List<IDbSettings.DbParameter> AdditionalParameters => _AdditionalParameters;

    /// <summary>
    ///     Generierung einer eindeutigen Id
    /// </summary>
    public int AutoId => GetHashCode();

    /// <summary>
    /// Same low-32-bit mixing as the Access settings; a null Server, Schema, UserName or Password
    /// contributes zero, and Schema is null unless the schema constructor set it.
    /// </summary>
    public override int GetHashCode()
    {
        HashCodeNoOverflow hash = default;
        hash.Int32 = 17;
        checked
        {
            hash.Int64 = hash.Int32 * 23L + (Server?.GetHashCode() ?? 0);
            hash.Int64 = hash.Int32 * 23L + (Schema?.GetHashCode() ?? 0);
            hash.Int64 = hash.Int32 * 23L + (UserName?.GetHashCode() ?? 0);
            hash.Int64 = hash.Int32 * 23L + (Password?.GetHashCode() ?? 0);
            hash.Int64 = hash.Int32 * 23L + Direct.GetHashCode();
        }

        return Math.Abs(hash.Int32);
    }

    /// <summary>
    /// Both fields sit at offset 0, so reading Int32 after writing Int64 yields the low 32 bits on
    /// little-endian layouts.
    /// </summary>
    [StructLayout(LayoutKind.Explicit)]
    private struct HashCodeNoOverflow
    {
        [FieldOffset(0)] public long Int64;

        [FieldOffset(0)] public int Int32;
    }
}
