/*
 * Holds connection settings for an Access database file: a path and password fixed at
 * construction, plus the engine, which is kept as the "engine" entry of the additional-parameter
 * list rather than in a field. UseJet, UseAce and Engine all read and write that one entry. The
 * hash, and so AutoId, combines every exposed setting including the engine.
 */
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using CynoDor.Contracts.Data;
using CynoDor.GlobalObjects.Tools.Extensions;
using Microsoft.VisualBasic.CompilerServices;

namespace CynoDor.Data.Access;

[ComVisible(false)]
[Serializable]
public class AccSettings : IDbSettings
{
    #region Constants

    private const string JetProvider = "Microsoft.Jet.OLEDB.4.0";
    private const string AceProvider = "Microsoft.ACE.OLEDB.12.0";

    #endregion

    #region Fields

    private readonly string _pwd;
    private readonly string _pathMdb;

    #endregion

    #region Constructors

    /// <summary>
    /// Seeds the parameter list with the ACE provider, because Engine reads and writes through that
    /// list; both public constructors chain here first.
    /// </summary>
    private AccSettings()
    {
        _additionalParameters = new List<IDbSettings.DbParameter>
        {
            new("engine", AceProvider) // Standard
        };
        if (IntPtr.Size > 4) UseAce = true; // x64-Systeme können nur ACE verwenden
    }

    public AccSettings(string dbPath, string? pwd)
        : this()
    {
        _pathMdb = dbPath;
        _pwd = pwd;
    }

    public AccSettings(string dbPath)
        : this(dbPath, "")
    {
    }

    #endregion

    #region Properties

    public string Password => _pwd.ConvertTo("");

    public string Database => _pathMdb.ConvertTo("");

    public string UserName => "";

    public bool IntegratedSecurity => false;

    public string Server => "";

    public bool UseJet
    {
        get => Engine.IsEqual(JetProvider, true);
        // Assigning true switches the engine to Jet; assigning false switches it to ACE.
        set => Engine = value ? JetProvider : AceProvider;
    }

    public bool UseAce
    {
        get => Engine.IsEqual(AceProvider, true);
        // Assigning true switches the engine to ACE; assigning false switches it to Jet.
        set => Engine = value ? AceProvider : JetProvider;
    }

    public string Engine
    {
        // The fallback passed to ConvertTo is the Jet provider name, while the constructor seeds
        // ACE.
        get => this.GetParameter("engine").ConvertTo(JetProvider);
        private set => this.SetParameter("engine", value);
    }


    private readonly List<IDbSettings.DbParameter> _additionalParameters;
    public List<IDbSettings.DbParameter> AdditionalParameters => _additionalParameters;

    public int AutoId => GetHashCode();

    /// <summary>
    /// Each step multiplies the low 32 bits by 23 in long arithmetic and adds one property hash,
    /// e.g. 17*23 = 391 plus the Server hash for the first step. Writing Int64 and reading Int32
    /// back keeps only the low bits on little-endian layouts, so the checked block does not
    /// overflow.
    /// </summary>
    public override int GetHashCode()
    {
        HashCodeNoOverflow hash = default;
        hash.Int32 = 17;
        checked
        {
            hash.Int64 = hash.Int32 * 23L + Server.GetHashCode();
            hash.Int64 = hash.Int32 * 23L + UserName.GetHashCode();
            hash.Int64 = hash.Int32 * 23L + Password.GetHashCode();
            hash.Int64 = hash.Int32 * 23L + Database.GetHashCode();
            hash.Int64 = hash.Int32 * 23L + IntegratedSecurity.GetHashCode();
            hash.Int64 = hash.Int32 * 23L + Engine.GetHashCode();
        }

        return Math.Abs(hash.Int32);
    }

    #endregion

    [StructLayout(LayoutKind.Explicit)]
    private struct HashCodeNoOverflow
    {
        [FieldOffset(0)] public long Int64;

        [FieldOffset(0)] public int Int32;
    }
}
