/*
 * Exposes read-only connection settings that a database implementation reads: server, database,
 * credentials, integrated security, an AutoId value and extra name/value parameters. The nested
 * DbParameter holds one extra setting as two strings.
 */
using System;
using System.Collections.Generic;

namespace CynoDor.Contracts.Data
{
  [CLSCompliant(true)]
  public interface IDbSettings
  {
    #region Properties

    String Server { get; }

    String Database { get; }

    String UserName { get; }

    String Password { get; }

    bool IntegratedSecurity { get; }

    int AutoId { get; }

    List<DbParameter> AdditionalParameters { get; }

    #endregion Properties

    #region Subklasse DbParameter

    public class DbParameter
    {
      private string _Name;
      private string _Value;

      public string Name { get { return _Name; } set { _Name = value; } }
      public string Value { get { return _Value; } set { _Value = value; } }

      /// <summary>
      /// Sets both fields directly; the class has no parameterless constructor.
      /// </summary>
      public DbParameter(string name, string value)
      {
        _Name = name;
        _Value = value;
      }
    }

    #endregion Subklasse DbParameter
  }
}
