/*
 * Answers questions about table-to-table links stored in a DataTable whose layout GetTabInfo
 * describes. Each row is one link: two tables, the key column on each side, a connection kind, an
 * optional comma-separated list of link ids, a link type and a flag. Every query builds a DataView
 * row filter over LinkDataTable. The LinkInfo queries pass matching rows to GetSingleLinkInfo,
 * which orients a row from the caller's table. For interlink rows, AddLinklisteInterlink replaces
 * the row with the chain of links its id list names, recursing for nested interlinks. The only
 * state is the table given to the constructor.
 */
using CynoDor.Contracts;
using CynoDor.Contracts.Data;
using System;
using System.Data;
using System.Collections.Generic;
using System.Linq;
using Microsoft.VisualBasic;
using CynoDor.Contracts.Data.Tables;
using LinkVerbindung = CynoDor.Contracts.Data.Tables.ILink.LinkVerbindung;


namespace CynoDor.Project.Contracts.Config.Tables
{
    public class ConfigLink
    {
        /// <summary>
        /// Name is the table name and the Col constants are its column names. Several row filters
        /// below spell out Tab1, Tab2 and Id literally, so renaming ColTab1, ColTab2 or ColId also
        /// means editing those filter strings.
        /// </summary>
        public const string Name = "Link";
        public const string ColId = "Id";
        public const string ColTab1 = "Tab1";
        public const string ColLink1 = "Link1";
        public const string ColTab2 = "Tab2";
        public const string ColLink2 = "Link2";
        public const string ColVerbindung = "Verbindung";
        public const string ColInterlink = "interlink";
        public const string ColLinktyp = "LinkTyp";
        public const string ColKeineLoeschweitergabe = "KeineLoeschWeitergabe";

        /// <summary>
        /// Builds the layout: Id as an int primary key, eight string columns of at most 50
        /// characters, and KeineLoeschWeitergabe as bool. colId is created first so that the same
        /// object is both the first column and the primary-key column.
        /// </summary>
        public static ITableInfo GetTabInfo()
        {
            var colId = new ColumnInfo()
            {
                ColumnName = ColId,
                DataTypeFullName = typeof(int).FullName
            };

            return new TableInfo
            {
                TableName = Name,
                ColumnInfos = { colId, new ColumnInfo()
                    {
                        ColumnName = ColTab1,
                        DataTypeFullName = typeof(string).FullName,
                        ColumnSize = 50
                    }, new ColumnInfo()
                    {
                        ColumnName = ColLink1,
                        DataTypeFullName = typeof(string).FullName,
                        ColumnSize = 50
                    }, new ColumnInfo()
                    {
                        ColumnName = ColTab2,
                        DataTypeFullName = typeof(string).FullName,
                        ColumnSize = 50
                    }, new ColumnInfo()
                    {
                        ColumnName = ColLink2,
                        DataTypeFullName = typeof(string).FullName,
                        ColumnSize = 50
                    }, new ColumnInfo()
                    {
                        ColumnName = ColVerbindung,
                        DataTypeFullName = typeof(string).FullName,
                        ColumnSize = 50
                    }, new ColumnInfo()
                    {
                        ColumnName = ColInterlink,
                        DataTypeFullName = typeof(string).FullName,
                        ColumnSize = 50
                    }, new ColumnInfo()
                    {
                        ColumnName = ColLinktyp,
                        DataTypeFullName = typeof(string).FullName,
                        ColumnSize = 50
                    }, new ColumnInfo()
                    {
                        ColumnName = ColKeineLoeschweitergabe,
                        DataTypeFullName = typeof(bool).FullName
                    }},
                PrimaryKey = IndexInfo.NewPrimaryKeyIndex(Name, colId)
            };
        }

        /// <summary>
        /// Keeps the given table as it is. Each query reads it through a new DataView, so rows
        /// added later are seen by later calls.
        /// </summary>
        public ConfigLink(DataTable dt)
        {
            LinkDataTable = dt;
        }

        public System.Data.DataTable LinkDataTable { get; }

        /// <summary>
        /// Prüft die Konfiguration darauf, ob vonTab in irgendeiner Form mit nachTab verbunden ist
        /// </summary>
        /// <param name="vonTab">Referenz-Tabelle</param>
        /// <param name="nachTab">Zu prüfende Tabelle</param>
        /// <returns></returns>
        public bool LinkExists(string vonTab, string nachTab)
        {
            var dv = new DataView(LinkDataTable);
            // The filter matches a link stored in either direction, so LinkExists("A","B") and
            // LinkExists("B","A") give the same answer.
            dv.RowFilter = "(Tab1 = " + vonTab.HQ() + " AND Tab2 = " + nachTab.HQ() + ") OR (Tab1 = " + nachTab.HQ() + " AND Tab2 = " + vonTab.HQ() + ")";
            return (dv.Count > 0);
        }

        /// <summary>
        /// Prüft die Konfiguration darauf, ob die Verknüpfung linkId die Tabelle vonTab enthält
        /// </summary>
        /// <param name="linkId">ID der Verknüpfung</param>
        /// <param name="vonTab">Referenz-Tabelle</param>
        /// <returns></returns>
        public bool LinkExists(int linkId, string vonTab)
        {
            var dv = new DataView(LinkDataTable);
            // In DataView expressions AND binds tighter than OR, so this reads (Id = linkId AND
            // Tab1 = vonTab) OR (Id = linkId AND Tab2 = vonTab). It is true when that link has
            // vonTab on either side.
            dv.RowFilter = ColId + " = " + linkId + " AND " + ColTab1 + " = " + vonTab.HQ() + " OR " + ColId + " = " + linkId + " AND " + ColTab2 + " = " + vonTab.HQ();
            return (dv.Count > 0);
        }

        public CynoDor.Contracts.Data.Tables.ILink.LinkInfo[] GetLinkInfos(string vonTab, string nachTab)
        {
            string rowFilter;
            // This matches either direction, but GetLinkInfosMain uses only the first matching row
            // and orients it from vonTab.
            rowFilter = "(Tab1 = " + vonTab.HQ() + " AND Tab2 = " + nachTab.HQ() + ") OR (Tab1 = " + nachTab.HQ() + " AND Tab2 = " + vonTab.HQ() + ")";
            return GetLinkInfosMain(vonTab, rowFilter);
        }

        /// <summary>
        /// Returns Infos on Links as Lists of LinkInfos for LinkedTables
        /// </summary>
        /// <param name="vonTab"></param>
        /// <param name="nachTab"></param>
        /// <returns></returns>
        public List<CynoDor.Contracts.Data.Tables.ILink.LinkInfo[]> GetLinkInfosList(string vonTab, string nachTab)
        {
            string rowFilter;
            rowFilter = "(Tab1 = " + vonTab.HQ() + " AND Tab2 = " + nachTab.HQ() + ") OR (Tab1 = " + nachTab.HQ() + " AND Tab2 = " + vonTab.HQ() + ")";
            // Uses the same two-way filter, but every matching row gives its own array, so several
            // links between the same pair are all returned.
            return GetLinkInfosMainGenericList(vonTab, rowFilter);
        }

        public CynoDor.Contracts.Data.Tables.ILink.LinkInfo[] GetForwardLinkInfos(string vonTab, string nachTab)
        {
            var rowFilter = GetForwardLinkInfosFilter(vonTab, nachTab);
            return GetLinkInfosMain(vonTab, rowFilter);
        }

        public List<CynoDor.Contracts.Data.Tables.ILink.LinkInfo[]> GetForwardLinkInfosList(string vonTab, string nachTab)
        {
            var rowFilter = GetForwardLinkInfosFilter(vonTab, nachTab);
            return GetLinkInfosMainGenericList(vonTab, rowFilter);
        }

        private string GetForwardLinkInfosFilter(string vonTab, string nachTab)
        {
            string rowFilter;
            // Forward means vonTab is in Tab1 and nachTab is in Tab2. A link stored the other way
            // round is not matched, and GetLinkInfosMain then throws because it finds no row.
            rowFilter = "(Tab1 = " + vonTab.HQ() + " AND Tab2 = " + nachTab.HQ() + ")";
            return rowFilter;
        }

        /// <summary>
        /// Returns Infos on Links as Lists of LinkInfo
        /// </summary>
        /// <param name="id"></param>
        /// <param name="vonTab"></param>
        /// <returns></returns>
        public CynoDor.Contracts.Data.Tables.ILink.LinkInfo[] GetLinkInfos(int id, string vonTab)
        {
            // Selects by Id alone. vonTab must be Tab1 or Tab2 of that row, otherwise
            // GetSingleLinkInfo throws.
            return GetLinkInfosMain(vonTab, $"{ColId}={id}");
        }

        public List<string> GetLinkedTables(string tblName)
        {
            return GetLinkedTables(tblName, false);
        }

        public List<string> GetForwardLinkedTables(string tblName)
        {
            return GetLinkedTables(tblName, true);
        }

        /// <summary>
        /// Collects the table on the other side of each link that touches tblName. With
        /// forwardOnly, only rows with tblName in Tab1 count, and a null name gives an empty list.
        /// Example: rows A-B, C-A and A-B give ["B","C"] for A, and ["B"] with forwardOnly.
        /// </summary>
        private List<string> GetLinkedTables(string tblName, bool forwardOnly)
        {
            var returnList = new List<string>();
            string buf;

            if (tblName == null)
                return returnList;

            // Tabellenverknüpfung ermitteln (sortiert)
            var dv = new DataView(LinkDataTable);
            string f = "Tab1=" + tblName.HQ();
            if (!forwardOnly)
                f += " OR Tab2=" + tblName.HQ();
            dv.RowFilter = f;
            for (int i = 0; i < dv.Count; i++)
            {
                // A row with tblName on both sides takes this branch and adds tblName itself.
                if (dv[i].Row.GetString(ColTab1, "").IsEqual(tblName))
                {
                    buf = dv[i].Row.GetString(ColTab2);
                }
                else
                {
                    buf = dv[i].Row.GetString(ColTab1);
                }

                // doppelte Einträge vermeiden
                if (!returnList.Contains(buf))
                    returnList.Add(buf);
            }

            // Sorting gives callers the same order whatever the row order of the table.
            returnList.Sort();
            return returnList;
        }

        public List<string> GetLinkedTables(string tblName, string keyCol)
        {
            var dummyList = new List<CynoDor.Contracts.Data.Tables.ILink.LinkInfo>();
            // The single-link list filled by the helper is discarded here; only the table names
            // are returned.
            return GetLinkedTablesAndSingleLink(tblName, keyCol, ref dummyList);
        }

        /// <summary>
        /// Works like GetLinkedTables, but a row counts only when the key column on tblName's side
        /// equals keyCol after trimming keyCol. Unlike the other overload, a null tblName gives
        /// null rather than an empty list. Rows whose Verbindung text is Auf also add a LinkInfo
        /// holding both tables and keys to singleLinkInfoList.
        /// </summary>
        private List<string> GetLinkedTablesAndSingleLink(string tblName, string keyCol, ref List<CynoDor.Contracts.Data.Tables.ILink.LinkInfo> singleLinkInfoList)
        {
            var returnList = new List<string>();
            CynoDor.Contracts.Data.Tables.ILink.LinkInfo li = new CynoDor.Contracts.Data.Tables.ILink.LinkInfo();
            string buf;
            var dv = new DataView(LinkDataTable);

            if (tblName == null)
                    return null;

            // Tabellenverknüpfung ermitteln (sortiert)
            dv.RowFilter = "Tab1=" + tblName.HQ() + " OR Tab2=" + tblName.HQ();
            for (int i = 0; i < dv.Count; i++)
            {
                buf = null;
                li.VonTab = tblName;
                li.VonTabKey = keyCol;

                // Tab1 is compared with == here; when that fails, the row is handled as having
                // tblName in Tab2.
                if (dv[i].Row.GetString(ColTab1) == tblName)
                {
                    if (dv[i].Row.GetString(ColLink1, "", DataRowVersion.Default, true).IsEqual(keyCol.Trim()))
                    {
                        buf = dv[i].Row.GetString(ColTab2);
                        li.NachTabKey = dv[i].Row.GetString(ColLink2);
                    }
                }
                else
                {
                    if (dv[i].Row.GetString(ColLink2, "", DataRowVersion.Default, true).IsEqual(keyCol.Trim()))
                    {
                        buf = dv[i].Row.GetString(ColTab1);
                        li.NachTabKey = dv[i].Row.GetString(ColLink1);
                    }
                }

                if (buf != null)
                {
                    // doppelte Einträge vermeiden
                    if (!returnList.Contains(buf))
                        returnList.Add(buf);

                    // This is a text comparison with LinkVerbindung.Auf.ToString(), so the
                    // Verbindung cell must hold the enum name with the same case.
                    if (dv[i].Row.GetString(ColVerbindung) == LinkVerbindung.Auf.ToString())
                    {
                        li.NachTab = buf;
                        singleLinkInfoList.Add(li);
                    }
                }
            }

            returnList.Sort();
            dv.RowFilter = "";
            return returnList;
        }

        /// <summary>
        /// Gathers the table names from both sides of all links through AddUnique. The list is not
        /// sorted, and an empty Link table gives an empty list.
        /// </summary>
        public List<string> GetAllTables()
        {
            var returnList = new List<string>();

            foreach (var dr in LinkDataTable.AsEnumerable())
            {
                returnList.AddUnique(dr.GetString(ColTab1, ""));
                returnList.AddUnique(dr.GetString(ColTab2, ""));
            }

            return returnList;
        }

        /// <summary>
        /// Uses only the first row the filter finds: it orients that row from vonTab, turns it into
        /// an array, and expands an interlink row into its chain of links. If no row matches, it
        /// throws with the filter text in the message; a failed expansion returns null.
        /// </summary>
        private CynoDor.Contracts.Data.Tables.ILink.LinkInfo[] GetLinkInfosMain(string vonTab, string rowFilter)
        {
            CynoDor.Contracts.Data.Tables.ILink.LinkInfo[] lLinkInfo = null;
            var dv = new DataView(LinkDataTable) { RowFilter = rowFilter };
            if (dv.Count > 0)
            {
                bool riVor;
                string interlinkListe;

                var li = GetSingleLinkInfo(vonTab, dv[0].Row, out riVor, out interlinkListe);
                if (li == null)
                    throw new Exception("Folgende Information wurde in der Konfigurationsdatei nicht gefunden:" + Environment.NewLine + $"Tabelle {Name}: " + rowFilter);
                lLinkInfo = li.ToNewArray();

                // An interlink row stands for a path through other links, and the expansion
                // replaces it in the array with those links.
                if (li.Verbindung == LinkVerbindung.Interlink)
                {
                    if (!AddLinklisteInterlink(ref lLinkInfo, interlinkListe, riVor))
                        return null;
                }
            }

            if (lLinkInfo == null)
                throw new Exception("Folgende Information wurde in der Konfigurationsdatei nicht gefunden:" + Environment.NewLine + $"Tabelle {Name}: " + rowFilter);
            return lLinkInfo;
        }

        /// <summary>
        /// Builds one array per matching row, each expanded as in GetLinkInfosMain. If no row
        /// matches, the result is an empty list instead of an exception; any failed expansion makes
        /// the whole result null.
        /// </summary>
        private List<CynoDor.Contracts.Data.Tables.ILink.LinkInfo[]> GetLinkInfosMainGenericList(string vonTab, string rowFilter)
        {
            var lLinkInfoList = new List<CynoDor.Contracts.Data.Tables.ILink.LinkInfo[]>();

            var dv = new DataView(LinkDataTable) { RowFilter = rowFilter };
            if (dv.Count > 0) 
            {
                foreach (DataRowView row in dv)
                {
                    int linkArrayIndex = 0;
                    CynoDor.Contracts.Data.Tables.ILink.LinkInfo[] lLinkInfo = { GetSingleLinkInfo(vonTab, row.Row, out bool riVor, out string interlinkListe) };

                    if (lLinkInfo[linkArrayIndex].Verbindung == LinkVerbindung.Interlink)
                    {
                        if (!AddLinklisteInterlink(ref lLinkInfo, interlinkListe, riVor))
                            return null;
                    }

                    if (lLinkInfo == null)
                        throw new Exception("Folgende Information wurde in der Konfigurationsdatei nicht gefunden:" + Environment.NewLine + $"Tabelle {Name}: " + rowFilter);

                    lLinkInfoList.Add(lLinkInfo);
                }
            }

            if (lLinkInfoList == null)
                throw new Exception("Folgende Information wurde in der Konfigurationsdatei nicht gefunden:" + Environment.NewLine + $"Tabelle {Name}: " + rowFilter);
            return lLinkInfoList;
        }

        /// <summary>
        /// Parses Verbindung ignoring case and orients the row from vonTab. If vonTab is Tab1, the
        /// row is read as it stands, riVor is true and KeineLoeschWeitergabe comes from its column
        /// (false by default). If vonTab is Tab2, the sides are swapped, riVor is false and
        /// KeineLoeschWeitergabe is set to true. interlinkListe stays empty unless the kind is
        /// Interlink.
        /// </summary>
        private CynoDor.Contracts.Data.Tables.ILink.LinkInfo GetSingleLinkInfo(string vonTab, DataRow dr, out bool riVor, out string interlinkListe)
        {
            interlinkListe = "";
            CynoDor.Contracts.Data.Tables.ILink.LinkInfo li;
            LinkVerbindung lv;
            string verbindung = dr.GetString(ColVerbindung, "", DataRowVersion.Default, true);
            try
            {
                lv = (LinkVerbindung)Enum.Parse(LinkVerbindung.Auf.GetType(), verbindung, true);
            }
            catch (Exception)
            {
                // Any text the enum cannot parse, including an empty cell, ends up here.
                throw new InvalidExpressionException(string.Format("{0} ist ungültig. Nur {1}, {2}, {3}, {4}, {5} und {6} sind erlaubt!", verbindung, LinkVerbindung.Auf, LinkVerbindung.Interlink, LinkVerbindung.Compound, LinkVerbindung.BackCompound, LinkVerbindung.Gemeinsam, LinkVerbindung.Nachfahre));
            }

            if (lv == LinkVerbindung.Interlink)
            {
                // Interlink-Liste nur bei Verbindung=Interlink
                interlinkListe = dr.GetString(ColInterlink, "", DataRowVersion.Default, true); // z.B. "1, 5, 2"
            }

            // When both sides name vonTab, this forward branch wins.
            if (dr.GetString(ColTab1, "", DataRowVersion.Default, true).IsEqual(vonTab))
            {
                li = new CynoDor.Contracts.Data.Tables.ILink.LinkInfo()
                {
                    Verbindung = lv,
                    Id = dr.GetInt32(ColId),
                    VonTab = dr.GetString(ColTab1, "", DataRowVersion.Default, true),
                    VonTabKey = dr.GetString(ColLink1, "", DataRowVersion.Default, true),
                    NachTab = dr.GetString(ColTab2, "", DataRowVersion.Default, true),
                    NachTabKey = dr.GetString(ColLink2, "", DataRowVersion.Default, true),
                    LinkTyp = dr.GetString(ColLinktyp, "", DataRowVersion.Default, true),
                    KeineLoeschWeitergabe = dr.GetBoolean(ColKeineLoeschweitergabe, false)
                };
                riVor = true;
            }
            else if (dr.GetString(ColTab2, "", DataRowVersion.Default, true).IsEqual(vonTab))
            {
                li = new CynoDor.Contracts.Data.Tables.ILink.LinkInfo()
                {
                    Verbindung = lv,
                    Id = dr.GetInt32(ColId),
                    VonTab = dr.GetString(ColTab2, "", DataRowVersion.Default, true),
                    VonTabKey = dr.GetString(ColLink2, "", DataRowVersion.Default, true),
                    NachTab = dr.GetString(ColTab1, "", DataRowVersion.Default, true),
                    NachTabKey = dr.GetString(ColLink1, "", DataRowVersion.Default, true),
                    LinkTyp = dr.GetString(ColLinktyp, "", DataRowVersion.Default, true),
                    KeineLoeschWeitergabe = true
                };
                riVor = false;
            }
            else
            {
                // A row that has vonTab on neither side cannot be oriented.
                throw new Exception(vonTab + " ist nicht im Link " + dr.GetString(ColId) + " vorhanden!");
            }

            // Read backwards, Compound becomes BackCompound and BackCompound becomes Compound; the
            // other kinds keep their value.
            if (!riVor)
            {
                // bei Rückwärts die Rollen vertauschen
                switch (li.Verbindung)
                {
                    case LinkVerbindung.Compound:
                        {
                            li.Verbindung = LinkVerbindung.BackCompound;
                            break;
                        }

                    case LinkVerbindung.BackCompound:
                        {
                            li.Verbindung = LinkVerbindung.Compound;
                            break;
                        }
                }
            }

            return li;
        }

        /// <summary>
        /// Replaces the last entry of lLinkInfo, an interlink, with the links named in
        /// interlinkListe, walking from that entry's VonTab until its NachTab is reached. Example:
        /// interlink A-D with list "1, 5, 2" and riVor true starts at A. Id 1 gives A-B and
        /// overwrites index 0, id 5 gives B-C at index 1, and id 2 gives C-D at index 2, whose
        /// NachTab D matches. With riVor false the ids are taken from last to first.
        /// </summary>
        private bool AddLinklisteInterlink(ref CynoDor.Contracts.Data.Tables.ILink.LinkInfo[] lLinkInfo, string interlinkListe, bool riVor)
        {
            var splitInterlink = interlinkListe.Split(',');
            if (!splitInterlink.Any())
                return false;

            var upper = Information.UBound(splitInterlink); // letzter Index der Interlist

            // Starting one below the last index makes the first hop land in the interlink entry's
            // own slot.
            int linkArrayIndex = Information.UBound(lLinkInfo) - 1; // letzter Index von lLinkInfo minus 1

            // bei Interlink geht es hier mit der Tabelle 'NachTab' weiter
            string vonTab = lLinkInfo[Information.UBound(lLinkInfo)].NachTab;

            // vonTab, set just above, is the end the chain must reach. nachTab is where the walk
            // starts, and it moves on to each hop's NachTab.
            string nachTab = lLinkInfo[linkArrayIndex + 1].VonTab;

            // wenn riVor = false dann rückwärts also upper bis 0
            for (int i = (riVor ? 0 : upper), loopTo = (riVor ? upper : 0), loopStep = (riVor ? 1 : -1); riVor ? i <= loopTo : i >= loopTo; i += loopStep)
            {
                var dv = new DataView(LinkDataTable);
                // Ids after a comma keep their leading space, which the filter expression accepts.
                var rowFilter = "Id = " + splitInterlink[i];
                dv.RowFilter = rowFilter;
                // Each hop is oriented from the table where the previous hop ended, so a listed
                // link may be stored in either direction.
                var li = GetSingleLinkInfo(nachTab, dv[0].Row, out bool riVor2, out string interlinkListe2);
                if (li == null) return false;

                linkArrayIndex += 1;
                CynoDor.Contracts.Data.Tables.ILink.LinkInfo[] lLinkInfoOld = lLinkInfo;
                // The array grows by one per hop. Copying at most linkArrayIndex + 1 old entries
                // keeps those before the new slot, and on the first hop the interlink entry is
                // then overwritten.
                lLinkInfo = new CynoDor.Contracts.Data.Tables.ILink.LinkInfo[linkArrayIndex + 1];
                if (lLinkInfoOld != null)
                {
                    Array.Copy(lLinkInfoOld, lLinkInfo, Math.Min(linkArrayIndex + 1, lLinkInfoOld.Length));
                }

                lLinkInfo[linkArrayIndex] = li;

                // A nested interlink expands in place through recursion, which replaces the entry
                // just stored. linkArrayIndex then jumps to the new end so the next hop follows
                // it.
                if (li.Verbindung == LinkVerbindung.Interlink)
                {
                    if (!AddLinklisteInterlink(ref lLinkInfo, interlinkListe2, riVor2))
                        return false;
                    linkArrayIndex = Information.UBound(lLinkInfo);
                }

                nachTab = lLinkInfo[linkArrayIndex].NachTab;
            }

            upper = Information.UBound(lLinkInfo);
            // The chain must end at the table the interlink led to; otherwise the listed ids do
            // not form that path.
            if (lLinkInfo[upper].NachTab != vonTab)
                throw new Exception(string.Format("Die im MultiJoin angebebene Tabelle {0} wurde nicht gefunden!", vonTab));

            return true;
        }
    }
}
