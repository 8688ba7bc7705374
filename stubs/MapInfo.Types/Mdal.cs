// Stand-in for MapInfo Pro's data access layer (MDAL, namespaces MapInfo.Engine and MapInfo.Data) as 022's debug pane
// uses it: the session's catalog opens a .TAB file under an alias and hands back the table; a connection's command
// asks the host of the session (the stand-in MapInfo Pro that started) for a single value.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;

namespace MapInfo.Engine
{
    public class Session
    {
        public static Session Current { get; } = new Session();
        public MapInfo.Data.Catalog Catalog { get; } = new MapInfo.Data.Catalog();
        /// <summary>The host the session runs in (set when the stand-in MapInfo Pro starts).</summary>
        public MapInfo.Types.IMapInfoPro Host { get; internal set; }
    }
}

namespace MapInfo.Data
{
    public class Table
    {
        public string Alias { get; internal set; }
        public string Path { get; internal set; }
    }

    public class Catalog
    {
        private readonly List<Table> _tables = new List<Table>();
        public IEnumerable<Table> Tables => _tables;

        /// <summary>Opens the table under its file name.</summary>
        public Table OpenTable(string tabPath) => OpenTable(tabPath, System.IO.Path.GetFileNameWithoutExtension(tabPath));

        /// <summary>Opens the table; a missing file throws, an alias already open is taken by the same file only.</summary>
        public Table OpenTable(string tabPath, string alias)
        {
            if (!File.Exists(tabPath)) throw new FileNotFoundException($"Table {tabPath} not found", tabPath);
            var open = _tables.FirstOrDefault(t => string.Equals(t.Alias, alias, StringComparison.OrdinalIgnoreCase));
            if (open != null)
            {
                if (string.Equals(System.IO.Path.GetFullPath(open.Path), System.IO.Path.GetFullPath(tabPath), StringComparison.OrdinalIgnoreCase)) return open;
                throw new InvalidOperationException($"Alias {alias} is in use");
            }
            var table = new Table { Alias = alias, Path = tabPath };
            _tables.Add(table);
            return table;
        }
    }

    public class MIConnection
    {
        public bool IsOpen { get; private set; }
        public void Open()
        {
            if (MapInfo.Engine.Session.Current.Host == null) throw new InvalidOperationException("No MapInfo Pro session");
            IsOpen = true;
        }
        public MICommand CreateCommand()
        {
            if (!IsOpen) throw new InvalidOperationException("Connection is closed");
            return new MICommand();
        }
        public void Close() => IsOpen = false;
    }

    public class MICommand : IDisposable
    {
        public string CommandText { get; set; }
        /// <summary>The first value of the query, as the host answers it.</summary>
        public object ExecuteScalar() => MapInfo.Engine.Session.Current.Host.EvalMapBasicCommand(CommandText);
        public void Dispose() { }
    }
}
