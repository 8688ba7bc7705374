' Sets up a group's configuration from a GCF file on a background thread. ImportGcf checks the
' file, then hands the file name, the group and two flags taken from the name to a
' BackgroundWorker. Its DoWork handler does all store work through one
' ProjektManagementDataStoreBL: it first applies the ALKIS or ALK defaults, then copies the file's
' macros, table metadata and attribute-list paths, and for other groups marks search-dialog
' columns. The ALKIS defaults are a primary key and static labels, plus, for database tables,
' fixed table relations, search macros, dialog metadata and statistics macros. The private helpers
' each create or change one kind of record and most call SaveChanges at once, so records are
' written step by step rather than in one unit.
Imports CynoDor.Contracts.Developer
Imports CynoDor.Contracts.Gis
Imports CynoDor.Project.Management.[Shared].Extensions
Imports CynoDor.Project.ManagementData
Imports CynoDor.Project.ManagementData.Config

''' <summary>
''' Keeps no instance fields; every method works on the group and the store context passed to it.
''' </summary>
Public Class GroupInitBL

    ''' <summary>
    ''' Carries the import arguments to the worker thread; both flags are worked out from the file
    ''' name before the worker starts.
    ''' </summary>
    Private Class GcfImporterHelper
        Public Property FileName As String
        Public Property Group As Group
        ''' <summary>
        ''' True when the file name without extension passes IsAlkis.
        ''' </summary>
        Public Property IsAlkis As Boolean
        ''' <summary>
        ''' True when the file name without extension passes IsAlk.
        ''' </summary>
        Public Property IsAlk As Boolean
    End Class

    ''6)	Startfunktion des GCF Import:
    ''Einstellung in Statische Bezeichnung und in der Suche
    ''Batch/Marco Import Kategorie anlegen und zuordnen.
    ''Statsitik anlegen
    Public Sub ImportGcf(fileName As String, group As Group)
        ' A file that FileIsConfigFile rejects is ignored without any message, and no worker is
        ' started.
        If Gcf.FileIsConfigFile(fileName) = False Then Exit Sub

        'GCF Importieren
        Dim gcfImporter = New System.ComponentModel.BackgroundWorker()
        ' Only DoWork is wired; with no completion or progress handler the caller gets no result,
        ' and errors end in the handler's own Catch.
        AddHandler gcfImporter.DoWork, AddressOf GcfImporterDoWork
        Dim helper = New GcfImporterHelper
        helper.FileName = fileName
        helper.Group = group
        ' Both flags can be true at once, e.g. for ALKIS_ALK_ALB.gcf, in which case InitAlkis runs
        ' and then InitAlk.
        helper.IsAlkis = IsAlkis(fileName)
        helper.IsAlk = IsAlk(fileName)
        ' Returns at once; the import then runs on a thread-pool thread with the helper as
        ' e.Argument.
        gcfImporter.RunWorkerAsync(helper)
    End Sub


    ''' <summary>
    ''' Worker body: applies the ALKIS/ALK defaults, imports macros, table metadata and
    ''' attribute-list paths, then sets search-dialog columns for other groups. All work uses one
    ''' context, which is disposed when the Using block ends.
    ''' </summary>
    Private Sub GcfImporterDoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs)

        Try
            ' ImportGcf always passes a helper, so this guard only acts when the handler is
            ' started some other way.
            If e.Argument Is Nothing Then Exit Sub
            Dim helper = DirectCast(e.Argument, GcfImporterHelper)
            ' One context for the whole import; the records that every helper below creates go
            ' through it.
            Using bl = ApplicationInfo.GetInfo.ProjektManagementDataStoreBL
                Dim fileName = helper.FileName
                Dim gcfFile As New Gcf(fileName)

                ' The group is reloaded through this context so that relations, labels and macros
                ' added to it belong to the same store; helper.Group is still used for its ID and
                ' for the macro and metadata calls below.
                Dim grp As Group = bl.GetGroup(helper.Group.GroupID)

                ' The ALKIS/ALK defaults run before the file's own metadata is copied, and because
                ' AddTableMetaData never replaces an existing key, values set here are kept.
                If helper.IsAlkis Then InitAlkis(grp, bl)
                If helper.IsAlk Then InitAlk(grp, bl)

                For Each item In gcfFile.Macros
                    ' A macro is created only when the group has none with that name; SaveChanges
                    ' runs inside the loop, so each new macro is written before the next name is
                    ' looked up.
                    If bl.GetMacro(item.Name, helper.Group).IsNull = True Then
                        Dim newMacro = bl.CreateMacro(item.Name, item.Text, helper.Group)

                        ' The file path is looked up by name in the store so the macro points at
                        ' the store's record, not at the object read from the file.
                        If item.FilePath.IsNotNull = True Then newMacro.FilePath = bl.GetFilePath(item.FilePath.Name)

                        newMacro.Type = item.Type
                        bl.AddToMacro(newMacro)

                        bl.SaveChanges()
                    End If
                Next

                ' Each entry goes through AddTableMetaData, so entries for tables the group lacks
                ' are skipped and keys that already exist keep their values.
                For Each item In gcfFile.TableMetaDatas
                    AddTableMetaData(item.Table.DisplayName, item.Key, item.Value, helper.Group, bl)
                Next

                ' Only controls with a non-empty function name are considered; that value becomes
                ' the Path metadata below.
                For Each item In (From c As Config.GcfControlInfo In gcfFile.GetControls()
                                  Where Not String.IsNullOrEmpty(c.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.ItemFunctionName))
                                  Select c)

                    'Attributliste referenz setzen
                    Dim layer = gcfFile.GetTableName(item.DialogId)
                    ' Controls whose dialog has no table name are skipped.
                    If String.IsNullOrEmpty(layer) = False Then

                        Dim itemValue = item.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.ItemName)
                        Dim linkId As Integer
                        ' The item name must parse as an integer link ID, e.g. "3" leads to
                        ' GetLink(3); text such as "abc" skips the control.
                        If Integer.TryParse(itemValue, linkId) = True Then

                            Dim link = gcfFile.GetLink(linkId)
                            If link Is Nothing = False Then
                                ' The path is attached to the table reached through the link, not
                                ' to the dialog's own table.
                                layer = gcfFile.GetLinkedTableName(layer, link)

                                Dim value = item.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.ItemFunctionName)
                                ' An existing Path key on that table is kept unchanged, since
                                ' AddTableMetaData only adds missing keys.
                                AddTableMetaData(layer, "Path", value, helper.Group, bl)
                            End If
                        End If
                    End If
                Next

                ' ALKIS and ALK groups stop here; the search-column defaults below apply only to
                ' other groups.
                If helper.IsAlkis = True OrElse helper.IsAlk = True Then Exit Sub

                'Die Suche sollte noch nicht angepasst worden sein
                Dim show = True
                ' show stays True only if no table of the group has a column already marked for
                ' the search dialog; a group with no tables also keeps True.
                grp.Table.LazyLoad
                For Each tbl As Table In grp.Table
                    tbl.ColumnInfo.LazyLoad()
                    Dim colCount = (From c As ColumnInfo In tbl.ColumnInfo
                                             Where c.IsForSearchDialog = True
                                             Select c).Count
                    ' One marked column anywhere is enough to leave the whole search setup
                    ' untouched.
                    If colCount > 0 Then
                        show = False
                        Exit For
                    End If
                Next

                If show = True Then

                    ' Each dialog table name from the file is matched to a group table by display
                    ' name with IsEqual; names without a matching table are skipped.
                    For Each item In gcfFile.GetDialogTables()
                        Dim dialogTable = (From t As ManagementData.Table In grp.Table
                                     Where t.DisplayName.IsEqual(item, True)).FirstOrDefault

                        If dialogTable.IsNotNull = True Then
                            Dim tablePath = dialogTable.GetFileName
                            ' Columns are marked only when the table's file exists on disk, and
                            ' then every column of that table is marked; SaveChanges still runs
                            ' for each matched table.
                            If IO.File.Exists(tablePath) Then
                                dialogTable.ColumnInfo.LazyLoad()

                                For Each add As ColumnInfo In dialogTable.ColumnInfo
                                    ' Each ColumnInfoBL is built on the same DataStore, so its
                                    ' update becomes part of this context's changes.
                                    Dim colBl = New ColumnInfoBL(bl.DataStore)
                                    colBl.UpdateColumnInfoIsForSearchDialog(add, True)
                                Next
                            End If

                            bl.SaveChanges()
                        End If

                    Next
                End If
            End Using
        Catch ex As Exception
            ' Any failure ends the import at that point and is only written to the protocol; steps
            ' already saved stay in the store.
            ApplicationInfo.GetInfo.Protocol.Write(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Defaults for ALK groups: index1 becomes the only primary-key column of Flurstücke, and three
    ''' static labels (Gemark, Flur, FlstNr) are added with empty select text and sort 1 to 3 when
    ''' the group has no labels yet.
    ''' </summary>
    Private Sub InitAlk(grp As Group, bl As ProjektManagementDataStoreBL)
        ' If the group has no Flurstücke table, SetPrimaryKey does nothing and the labels below
        ' are still created.
        SetPrimaryKey("Flurstücke", "index1", grp, bl)

        grp.StaticLabel.LazyLoad()
        ' Labels are only created for a group without any, so a rerun or a group with labels of
        ' its own is left as it is.
        If grp.StaticLabel.Count = 0 Then

            'Statische Bezeichnungen anlegen
            AddStaticLabel("Flurstücke", "Gemark", 1, "", True, 1, grp, bl)
            AddStaticLabel("Flurstücke", "Flur", 1, "", True, 2, grp, bl)
            AddStaticLabel("Flurstücke", "FlstNr", 1, "", True, 3, grp, bl)
        End If
    End Sub

    ''' <summary>
    ''' Defaults for ALKIS groups built on the Flurstücke table: primary key and four static labels,
    ''' then, unless the table is an ESRI shape, a fixed relation graph, five search macros, dustbin
    ''' metadata for dialog tables and four statistics macros. Each step saves as it goes, so a
    ''' later failure leaves earlier steps in place.
    ''' </summary>
    Private Sub InitAlkis(grp As Group, bl As ProjektManagementDataStoreBL)
        Dim vermtable = bl.GetTableByDisplayName("Flurstücke", grp)
        ' Without a Flurstücke table nothing ALKIS-specific is set up.
        If vermtable.IsNull Then Exit Sub

        SetPrimaryKey("Flurstücke", "index1", grp, bl)

        grp.StaticLabel.LazyLoad()
        If grp.StaticLabel.Count = 0 Then

            Dim beschriftungFunktion = ""
            Dim anzeigenameFunktion = ""
            ' Picks label SQL in the dialect of the Flurstücke table's storage type; for a type
            ' not listed both strings stay empty. The texts compare index1 with the token
            ' PrimaryKey and name tables in braces, and are stored exactly as written.
            Select Case vermtable.Type()
                Case IGis.TableType.ESRIShape
                    beschriftungFunktion = "select Flur + "", Flurstück: "" + Flurstück from Flurstücke where index1 = ""PrimaryKey"""
                    anzeigenameFunktion = "select Vorname + "" "" + Name from Buchung, Namensnummer, Personen where Personen.PersonenID = Namensnummer.PersonenID and Buchung.index0 = Namensnummer.index0 and Buchung.index1 = ""PrimaryKey"" group by PersonenID"
                Case IGis.TableType.SqlServer
                    beschriftungFunktion = "select f.[Flurstück] + isnull(', Flur: ' + nullif(f.[Flur],''), '') as Beschriftung from {Flurstücke} f where f.[index1] = 'PrimaryKey'"
                    anzeigenameFunktion = "select distinct p.[Vorname] + ' ' + p.[Name] as Anzeigename from {Buchung} b, {Namensnummer} n, {Personen} p where p.[PersonenID] = n.[PersonenID] and b.[index0] = n.[index0] and b.[index1] = 'PrimaryKey'"
                Case IGis.TableType.Oracle
                    beschriftungFunktion = "select concat(f.[FLURSTÜCK], decode(f.[FLUR], NULL, '', ', Flur: ' || f.[FLUR])) as [BESCHRIFTUNG] from {FLURSTÜCKE} f where f.[INDEX1] = 'PrimaryKey'"
                    anzeigenameFunktion = "select distinct (concat(concat(p.[VORNAME], ' '), p.[NAME])) as [ANZEIGENAME] from {Buchung} b, {Namensnummer} n, {Personen} p where p.[PERSONENID] = n.[PERSONENID] and b.[INDEX0] = n.[INDEX0] and b.[INDEX1] = 'PrimaryKey'"
                Case IGis.TableType.Postgres
                    beschriftungFunktion = "select concat_ws(', Flur: ', f.[Flurstück], nullif(f.[Flur], '')) as [Beschriftung] from {Flurstücke} f where f.[index1] = 'PrimaryKey'"
                    anzeigenameFunktion = "select distinct concat_ws(' ', p.[Vorname], p.[Name]) as [Anzeigename] from {Buchung} b, {Namensnummer} n, {Personen} p where p.[PersonenID] = n.[PersonenID] and b.[index0] = n.[index0] and b.[index1] = 'PrimaryKey'"
            End Select

            'Statische Bezeichnungen anlegen
            AddStaticLabel("Flurstücke", "Gemarkung", 1, "", True, 1, grp, bl)
            ' Only Flurstück and Eigentümer get a select text; Eigentümer is created with 3 as the
            ' third argument where the other labels use 1.
            AddStaticLabel("Flurstücke", "Flurstück", 1, beschriftungFunktion, True, 2, grp, bl)
            AddStaticLabel("Flurstücke", "Lagebezeichnung", 1, "", True, 3, grp, bl)
            AddStaticLabel("Flurstücke", "Eigentümer", 3, anzeigenameFunktion, True, 4, grp, bl)

        End If

        ' Shape tables stop here; relations, search macros and statistics are built only for the
        ' other table types.
        If vermtable.Type = IGis.TableType.ESRIShape Then Exit Sub

        ' Errors from here on are shown through Message.Show and do not reach the worker's Catch,
        ' so DoWork goes on with the file's macros and metadata afterwards.
        Try
            Dim tblBuch = bl.GetTableByDisplayName("Buchung", grp)
            Dim tblNamensnummer = bl.GetTableByDisplayName("Namensnummer", grp)
            Dim tblPerson = bl.GetTableByDisplayName("Personen", grp)
            Dim tblTatsaechlicheNutzung = bl.GetTableByDisplayName("Tatsächliche_Nutzung_Flst", grp)
            Dim tblLage = bl.GetTableByDisplayName("Lagebezeichnung", grp)
            Dim tblGrundbuch = bl.GetTableByDisplayName("Grundbuch", grp)

            Dim tables() = {tblBuch, tblNamensnummer, tblPerson, tblTatsaechlicheNutzung, tblLage, tblGrundbuch}
            ' All six tables must exist in the group; if any is missing the method returns
            ' quietly, after the labels above were already saved.
            If tables.Any(Function(tbl) tbl Is Nothing) Then Exit Sub

            'Auf Default initialisieren
            Dim tblRelBl = New TableRelationBL(bl.DataStore)
            Dim relations = tblRelBl.GetTableRelations(grp)

            ' If the group has any relation whose type is not ALKIS, the default graph is not
            ' built, which leaves those relations as they are.
            Dim hasRelations = relations.Any(Function(tr) tr.Type.IsEqual("ALKIS", True) = False)
            If hasRelations Then Exit Sub

            ' Earlier ALKIS relations are removed before the graph is built again, so running the
            ' import twice does not duplicate them; the deletes are written by the SaveChanges
            ' inside the next AddTableRelation.
            For Each relation In (From t In tblRelBl.GetTableRelations(grp)
                                  Where t.Type.IsEqual("ALKIS", True))

                tblRelBl.DeleteTableRelation(relation)
            Next

            ' Join chain from parcels to persons: Flurstücke.index1 to Buchung.index1,
            ' Buchung.index0 to Namensnummer.index0, then Namensnummer.PersonenID to
            ' Personen.PersonenID; the number before "ALKIS" is each relation's Sort value.
            Dim rel1 = AddTableRelation(vermtable, "index1", tblBuch, "index1", Types.Search.LinkType.JOIN, 1010, "ALKIS", bl)
            Dim rel2 = AddTableRelation(tblBuch, "index0", tblNamensnummer, "index0", Types.Search.LinkType.JOIN, 1011, "ALKIS", bl)
            Dim rel3 = AddTableRelation(tblNamensnummer, "PersonenID", tblPerson, "PersonenID", Types.Search.LinkType.JOIN, 1012, "ALKIS", bl)

            ' MULTIJOIN from Flurstücke to Personen with empty column names; its links list rel1,
            ' rel2 and rel3 with orders 1001 to 1003, so the multi-join is made of those three
            ' joins in sequence.
            Dim rel1000 = AddTableRelation(vermtable, "", tblPerson, "", Types.Search.LinkType.MULTIJOIN, 1000, "ALKIS", bl)
            AddTableRelationLink(rel1000, rel1, 1001, bl)
            AddTableRelationLink(rel1000, rel2, 1002, bl)
            AddTableRelationLink(rel1000, rel3, 1003, bl)

            ' Second chain: Lagebezeichnung to Tatsächliche_Nutzung_Flst and on to Flurstücke,
            ' both joined on index1.
            Dim rel4 = AddTableRelation(tblLage, "index1", tblTatsaechlicheNutzung, "index1", Types.Search.LinkType.JOIN, 1008, "ALKIS", bl)
            Dim rel5 = AddTableRelation(tblTatsaechlicheNutzung, "index1", vermtable, "index1", Types.Search.LinkType.JOIN, 1009, "ALKIS", bl)
            ' The links place rel4, rel5 and then the parcel-to-person chain rel1 to rel3 under
            ' rel1100 with orders 1101 to 1105, so it reaches Personen from Lagebezeichnung in
            ' five joins.
            Dim rel1100 = AddTableRelation(tblLage, "", tblPerson, "", Types.Search.LinkType.MULTIJOIN, 1100, "ALKIS", bl)
            AddTableRelationLink(rel1100, rel4, 1101, bl)
            AddTableRelationLink(rel1100, rel5, 1102, bl)
            AddTableRelationLink(rel1100, rel1, 1103, bl)
            AddTableRelationLink(rel1100, rel2, 1104, bl)
            AddTableRelationLink(rel1100, rel3, 1105, bl)

            ' A BASE relation from Flurstücke to itself with index1 as source column; rel1021 and
            ' rel1022 below are the relations that the Grundbuch and Adresse searches are bound
            ' to.
            Dim pk = AddTableRelation(vermtable, "index1", vermtable, "", Types.Search.LinkType.BASE, 1020, "ALKIS", bl)
            Dim rel1021 = AddTableRelation(tblGrundbuch, "PersonenID", tblPerson, "PersonenID", Types.Search.LinkType.JOIN, 1021, "ALKIS", bl)
            Dim rel1022 = AddTableRelation(tblLage, "index1", vermtable, "index1", Types.Search.LinkType.JOIN, 1022, "ALKIS", bl)



            'SearchFilter anlegen andlegen
            'Suche Flurstück
            Dim xml_flurst = <v><![CDATA[<?xml version="1.0" encoding="utf-16"?>
<SearchData xmlns:xsi="http://www.w3.org/2001/XMLSchema-instance" xmlns:xsd="http://www.w3.org/2001/XMLSchema">
  <Name>Suche Flurstücke</Name>
  <Layout>
	<LayoutType>SingleColumn</LayoutType>
	<Width>520</Width>
	<Height>400</Height>
  </Layout>
  <Advanced>
	<AutoComplete xsi:nil="true" />
	<AutoCompleteMinSearchTermLength xsi:nil="true" />
	<AutoCompleteDelay xsi:nil="true" />
	<SearchOnClear xsi:nil="true" />
	<CloseOnFilecard xsi:nil="true" />
  </Advanced>
  <Tables>
	<SearchTable>
	  <Name>Flurstücke</Name>
	  <Label>Flurstücke</Label>
	  <Id>78a7f1c8-3b1e-4fa2-9a95-ad313b1f927b</Id>
	  <LabelVisible>false</LabelVisible>
	  <SearchColumns>
		<SearchColumn>
		  <Name>Gemarkung</Name>
		  <Label>Gemarkung</Label>
		  <DataTypeString>System.String</DataTypeString>
		  <IsPrimaryKey>false</IsPrimaryKey>
		  <TableName>Flurstücke</TableName>
		  <Order>2</Order>
		  <SearchOperator>Like</SearchOperator>
		  <SearchOperatorVisible>true</SearchOperatorVisible>
		  <SearchControl>ComboBox</SearchControl>
		  <LabelVisible>true</LabelVisible>
		  <SearchOnClear>true</SearchOnClear>
		  <AutoCompleteMinSearchTermLength>1</AutoCompleteMinSearchTermLength>
		  <AutoCompleteDelay>300</AutoCompleteDelay>
		  <AutoComplete>true</AutoComplete>
		</SearchColumn>
		<SearchColumn>
		  <Name>Flurstück</Name>
		  <Label>Flurstück</Label>
		  <DataTypeString>System.String</DataTypeString>
		  <IsPrimaryKey>false</IsPrimaryKey>
		  <TableName>Flurstücke</TableName>
		  <Order>0</Order>
		  <SearchOperator>Like</SearchOperator>
		  <SearchOperatorVisible>true</SearchOperatorVisible>
		  <SearchControl>ComboBox</SearchControl>
		  <LabelVisible>true</LabelVisible>
		  <SearchOnClear>true</SearchOnClear>
		  <AutoCompleteMinSearchTermLength>1</AutoCompleteMinSearchTermLength>
		  <AutoCompleteDelay>300</AutoCompleteDelay>
		  <AutoComplete>true</AutoComplete>
		</SearchColumn>
		<SearchColumn>
		  <Name>Fläche</Name>
		  <Label>Fläche</Label>
		  <DataTypeString>System.Double</DataTypeString>
		  <IsPrimaryKey>false</IsPrimaryKey>
		  <TableName>Flurstücke</TableName>
		  <Order>4</Order>
		  <SearchOperator>Equals</SearchOperator>
		  <SearchOperatorVisible>true</SearchOperatorVisible>
		  <SearchControl>ComboBox</SearchControl>
		  <LabelVisible>true</LabelVisible>
		  <SearchOnClear>true</SearchOnClear>
		  <AutoCompleteMinSearchTermLength>1</AutoCompleteMinSearchTermLength>
		  <AutoCompleteDelay>300</AutoCompleteDelay>
		  <AutoComplete>true</AutoComplete>
		</SearchColumn>
	  </SearchColumns>
	</SearchTable>
  </Tables>
  <ResultTables>
	<ResultTable>
	  <Name>Flurstücke</Name>
	  <Label>Flurstücke</Label>
	  <Id>78a7f1c8-3b1e-4fa2-9a95-ad313b1f927b</Id>
	  <LabelVisible>false</LabelVisible>
	  <ResultColumns>
		<ResultColumn>
		  <Name>Gemarkung</Name>
		  <Label>Gemarkung</Label>
		  <DataTypeString>System.String</DataTypeString>
		  <IsPrimaryKey>false</IsPrimaryKey>
		  <TableName>Flurstücke</TableName>
		  <Order>1</Order>
		  <Visible>true</Visible>
		</ResultColumn>
		<ResultColumn>
		  <Name>Flurstück</Name>
		  <Label>Flurstück</Label>
		  <DataTypeString>System.String</DataTypeString>
		  <IsPrimaryKey>false</IsPrimaryKey>
		  <TableName>Flurstücke</TableName>
		  <Order>2</Order>
		  <Visible>true</Visible>
		</ResultColumn>
		<ResultColumn>
		  <Name>Lagebezeichnung</Name>
		  <Label>Lagebezeichnung</Label>
		  <DataTypeString>System.String</DataTypeString>
		  <IsPrimaryKey>false</IsPrimaryKey>
		  <Order>3</Order>
		  <Visible>true</Visible>
		</ResultColumn>
		<ResultColumn>
		  <Name>Fläche</Name>
		  <Label>Fläche</Label>
		  <DataTypeString>System.Double</DataTypeString>
		  <IsPrimaryKey>false</IsPrimaryKey>
		  <TableName>Flurstücke</TableName>
		  <Order>4</Order>
		  <Visible>true</Visible>
		</ResultColumn>
		<ResultColumn>
		  <Name>MI_PRINX</Name>
		  <Label>MI_PRINX</Label>
		  <DataTypeString>System.Int32</DataTypeString>
		  <IsPrimaryKey>true</IsPrimaryKey>
		  <TableName>Flurstücke</TableName>
		  <Order>15</Order>
		  <Visible>false</Visible>
		</ResultColumn>
	  </ResultColumns>
	</ResultTable>
  </ResultTables>
</SearchData>]]></v>

            ' Each search definition is XML held in a CDATA literal; Value yields the text inside
            ' the CDATA and Trim strips any surrounding whitespace, so the stored text begins with
            ' the XML declaration. The parcel search is bound to rel1000 and gets sort 1.
            AddMacro("Suche Flurstück", rel1000, xml_flurst.Value.Trim, "'ALKIS", "ALKIS", "1288", 1, grp, ManagementData.MacroTypeEnum.SelectFrame, bl)

            'Suche Eigentümer
            Dim xml_eigentuemer = <v><![CDATA[<?xml version="1.0" encoding="utf-16"?>
<SearchData xmlns:xsi="http://www.w3.org/2001/XMLSchema-instance" xmlns:xsd="http://www.w3.org/2001/XMLSchema">
  <Name>Suche Eigentümer</Name>
  <Layout>
	<LayoutType>Auto</LayoutType>
	<Width>520</Width>
	<Height>400</Height>
  </Layout>
  <Advanced>
	<AutoComplete>true</AutoComplete>
	<AutoCompleteMinSearchTermLength>3</AutoCompleteMinSearchTermLength>
	<AutoCompleteDelay xsi:nil="true" />
	<SearchOnClear xsi:nil="true" />
	<CloseOnFilecard xsi:nil="true" />
  </Advanced>
  <Tables>
	<SearchTable>
	  <Name>Personen</Name>
	  <Label>Personen</Label>
	  <Id>5618275f-f542-451c-890c-3aec00307271</Id>
	  <LabelVisible>false</LabelVisible>
	  <SearchColumns>
		<SearchColumn>
		  <Name>Name</Name>
		  <Label>Name</Label>
		  <DataTypeString>System.String</DataTypeString>
		  <IsPrimaryKey>false</IsPrimaryKey>
		  <TableName>Personen</TableName>
		  <Order>0</Order>
		  <SearchOperator>Like</SearchOperator>
		  <SearchOperatorVisible>true</SearchOperatorVisible>
		  <SearchControl>ComboBox</SearchControl>
		  <LabelVisible>true</LabelVisible>
		  <SearchOnClear>true</SearchOnClear>
		  <AutoCompleteMinSearchTermLength>1</AutoCompleteMinSearchTermLength>
		  <AutoCompleteDelay>300</AutoCompleteDelay>
		  <AutoComplete>true</AutoComplete>
		</SearchColumn>
		<SearchColumn>
		  <Name>Vorname</Name>
		  <Label>Vorname</Label>
		  <DataTypeString>System.String</DataTypeString>
		  <IsPrimaryKey>false</IsPrimaryKey>
		  <TableName>Personen</TableName>
		  <Order>1</Order>
		  <SearchOperator>Like</SearchOperator>
		  <SearchOperatorVisible>true</SearchOperatorVisible>
		  <SearchControl>ComboBox</SearchControl>
		  <LabelVisible>true</LabelVisible>
		  <SearchOnClear>true</SearchOnClear>
		  <AutoCompleteMinSearchTermLength>1</AutoCompleteMinSearchTermLength>
		  <AutoCompleteDelay>300</AutoCompleteDelay>
		  <AutoComplete>true</AutoComplete>
		</SearchColumn>
	  </SearchColumns>
	</SearchTable>
  </Tables>
  <ResultTables>
	<ResultTable>
	  <Name>Flurstücke</Name>
	  <Label>Flurstücke</Label>
	  <Id>78a7f1c8-3b1e-4fa2-9a95-ad313b1f927b</Id>
	  <LabelVisible>false</LabelVisible>
	  <ResultColumns>
		<ResultColumn>
		  <Name>Gemarkung</Name>
		  <Label>Gemarkung</Label>
		  <DataTypeString>System.String</DataTypeString>
		  <IsPrimaryKey>false</IsPrimaryKey>
		  <TableName>Flurstücke</TableName>
		  <Order>1</Order>
		  <Visible>true</Visible>
		</ResultColumn>
		<ResultColumn>
		  <Name>Flurstück</Name>
		  <Label>Flurstück</Label>
		  <DataTypeString>System.String</DataTypeString>
		  <IsPrimaryKey>false</IsPrimaryKey>
		  <TableName>Flurstücke</TableName>
		  <Order>2</Order>
		  <Visible>true</Visible>
		</ResultColumn>
		<ResultColumn>
		  <Name>Lagebezeichnung</Name>
		  <Label>Lagebezeichnung</Label>
		  <DataTypeString>System.String</DataTypeString>
		  <IsPrimaryKey>false</IsPrimaryKey>
		  <TableName>Flurstücke</TableName>
		  <Order>3</Order>
		  <Visible>true</Visible>
		</ResultColumn>
		<ResultColumn>
		  <Name>Fläche</Name>
		  <Label>Fläche</Label>
		  <DataTypeString>System.Double</DataTypeString>
		  <IsPrimaryKey>false</IsPrimaryKey>
		  <TableName>Flurstücke</TableName>
		  <Order>4</Order>
		  <Visible>true</Visible>
		</ResultColumn>
		<ResultColumn>
		  <Name>MI_PRINX</Name>
		  <Label>MI_PRINX</Label>
		  <DataTypeString>System.Int32</DataTypeString>
		  <IsPrimaryKey>true</IsPrimaryKey>
		  <TableName>Flurstücke</TableName>
		  <Order>15</Order>
		  <Visible>false</Visible>
		</ResultColumn>
	  </ResultColumns>
	</ResultTable>
  </ResultTables>
</SearchData>]]></v>
            ' Owner search: it searches Personen and lists Flurstücke, bound to the same
            ' parcel-to-person relation rel1000 as the parcel search; sort 2.
            AddMacro("Suche Eigentümer", rel1000, xml_eigentuemer.Value.Trim, "'ALKIS", "ALKIS", "1290", 2, grp, ManagementData.MacroTypeEnum.SelectFrame, bl)

            'Suche Adresse
            Dim xml_adresse = <v><![CDATA[<?xml version="1.0" encoding="utf-16"?>
<SearchData xmlns:xsi="http://www.w3.org/2001/XMLSchema-instance" xmlns:xsd="http://www.w3.org/2001/XMLSchema">
  <Name>Suche Adresse</Name>
  <Layout>
	<LayoutType>Auto</LayoutType>
	<Width>520</Width>
	<Height>400</Height>
  </Layout>
  <Advanced>
	<AutoComplete xsi:nil="true" />
	<AutoCompleteMinSearchTermLength xsi:nil="true" />
	<AutoCompleteDelay xsi:nil="true" />
	<SearchOnClear xsi:nil="true" />
	<CloseOnFilecard xsi:nil="true" />
  </Advanced>
  <Tables>
	<SearchTable>
	  <Name>Lagebezeichnung</Name>
	  <Label>Lagebezeichnung</Label>
	  <Id>019e1470-fa93-4feb-a379-70dca8ae69f2</Id>
	  <LabelVisible>false</LabelVisible>
	  <SearchColumns>
		<SearchColumn>
		  <Name>Lagebezeichnung</Name>
		  <Label>Straße</Label>
		  <DataTypeString>System.String</DataTypeString>
		  <IsPrimaryKey>false</IsPrimaryKey>
		  <TableName>Lagebezeichnung</TableName>
		  <Order>5</Order>
		  <SearchOperator>Like</SearchOperator>
		  <SearchOperatorVisible>true</SearchOperatorVisible>
		  <SearchControl>ComboBox</SearchControl>
		  <LabelVisible>true</LabelVisible>
		  <SearchOnClear>true</SearchOnClear>
		  <AutoCompleteMinSearchTermLength>1</AutoCompleteMinSearchTermLength>
		  <AutoCompleteDelay>300</AutoCompleteDelay>
		  <AutoComplete>true</AutoComplete>
		</SearchColumn>
		<SearchColumn>
		  <Name>Hausnummer</Name>
		  <Label>Hausnummer</Label>
		  <DataTypeString>System.String</DataTypeString>
		  <IsPrimaryKey>false</IsPrimaryKey>
		  <TableName>Lagebezeichnung</TableName>
		  <Order>6</Order>
		  <SearchOperator>Like</SearchOperator>
		  <SearchOperatorVisible>true</SearchOperatorVisible>
		  <SearchControl>ComboBox</SearchControl>
		  <LabelVisible>true</LabelVisible>
		  <SearchOnClear>true</SearchOnClear>
		  <AutoCompleteMinSearchTermLength>1</AutoCompleteMinSearchTermLength>
		  <AutoCompleteDelay>300</AutoCompleteDelay>
		  <AutoComplete>true</AutoComplete>
		</SearchColumn>
	  </SearchColumns>
	</SearchTable>
  </Tables>
  <ResultTables>
	<ResultTable>
	  <Name>Flurstücke</Name>
	  <Label>Flurstücke</Label>
	  <Id>78a7f1c8-3b1e-4fa2-9a95-ad313b1f927b</Id>
	  <LabelVisible>false</LabelVisible>
	  <ResultColumns>
		<ResultColumn>
		  <Name>Gemarkung</Name>
		  <Label>Gemarkung</Label>
		  <DataTypeString>System.String</DataTypeString>
		  <IsPrimaryKey>false</IsPrimaryKey>
		  <TableName>Flurstücke</TableName>
		  <Order>1</Order>
		  <Visible>true</Visible>
		</ResultColumn>
		<ResultColumn>
		  <Name>Flurstück</Name>
		  <Label>Flurstück</Label>
		  <DataTypeString>System.String</DataTypeString>
		  <IsPrimaryKey>false</IsPrimaryKey>
		  <TableName>Flurstücke</TableName>
		  <Order>2</Order>
		  <Visible>true</Visible>
		</ResultColumn>
		<ResultColumn>
		  <Name>Lagebezeichnung</Name>
		  <Label>Lagebezeichnung</Label>
		  <DataTypeString>System.String</DataTypeString>
		  <IsPrimaryKey>false</IsPrimaryKey>
		  <TableName>Flurstücke</TableName>
		  <Order>3</Order>
		  <Visible>true</Visible>
		</ResultColumn>
		<ResultColumn>
		  <Name>Fläche</Name>
		  <Label>Fläche</Label>
		  <DataTypeString>System.Double</DataTypeString>
		  <IsPrimaryKey>false</IsPrimaryKey>
		  <TableName>Flurstücke</TableName>
		  <Order>3</Order>
		  <Visible>true</Visible>
		</ResultColumn>
		<ResultColumn>
		  <Name>MI_PRINX</Name>
		  <Label>MI_PRINX</Label>
		  <DataTypeString>System.Int32</DataTypeString>
		  <IsPrimaryKey>true</IsPrimaryKey>
		  <TableName>Flurstücke</TableName>
		  <Order>15</Order>
		  <Visible>false</Visible>
		</ResultColumn>
	  </ResultColumns>
	</ResultTable>
  </ResultTables>
</SearchData>]]></v>


            ' The address search is bound to rel1022, the direct join from Lagebezeichnung to
            ' Flurstücke, not to the longer rel1100 chain; sort 3.
            AddMacro("Suche Adresse", rel1022, xml_adresse.Value.Trim, "'ALKIS", "ALKIS", "1292", 3, grp, ManagementData.MacroTypeEnum.SelectFrame, bl)

            'Suche Grundbuch
            Dim xml_grundbuch = <v><![CDATA[<?xml version="1.0" encoding="utf-16"?>
<SearchData xmlns:xsi="http://www.w3.org/2001/XMLSchema-instance" xmlns:xsd="http://www.w3.org/2001/XMLSchema">
  <Name>Suche Grundbuch</Name>
  <Layout>
	<LayoutType>Auto</LayoutType>
	<Width>520</Width>
	<Height>400</Height>
  </Layout>
  <Advanced>
	<AutoComplete xsi:nil="true" />
	<AutoCompleteMinSearchTermLength xsi:nil="true" />
	<AutoCompleteDelay xsi:nil="true" />
	<SearchOnClear xsi:nil="true" />
	<CloseOnFilecard xsi:nil="true" />
  </Advanced>
  <Tables>
	<SearchTable>
	  <Name>Grundbuch</Name>
	  <Label>Grundbuch</Label>
	  <Id>b79bd6c6-b856-4e85-85fa-5700acf78721</Id>
	  <LabelVisible>false</LabelVisible>
	  <SearchColumns>
		<SearchColumn>
		  <Name>Buchungsbezirk</Name>
		  <Label>Buchungsbezirk</Label>
		  <DataTypeString>System.String</DataTypeString>
		  <IsPrimaryKey>false</IsPrimaryKey>
		  <Order>0</Order>
		  <SearchOperator>Like</SearchOperator>
		  <SearchOperatorVisible>true</SearchOperatorVisible>
		  <SearchControl>ComboBox</SearchControl>
		  <LabelVisible>true</LabelVisible>
		  <SearchOnClear>true</SearchOnClear>
		  <AutoCompleteMinSearchTermLength>1</AutoCompleteMinSearchTermLength>
		  <AutoCompleteDelay>300</AutoCompleteDelay>
		  <AutoComplete>true</AutoComplete>
		</SearchColumn>
		<SearchColumn>
		  <Name>BuchungsblattNr</Name>
		  <Label>BuchungsblattNr</Label>
		  <DataTypeString>System.Int32</DataTypeString>
		  <IsPrimaryKey>false</IsPrimaryKey>
		  <TableName>Grundbuch</TableName>
		  <Order>0</Order>
		  <SearchOperator>Equals</SearchOperator>
		  <SearchOperatorVisible>true</SearchOperatorVisible>
		  <SearchControl>ComboBox</SearchControl>
		  <LabelVisible>true</LabelVisible>
		  <SearchOnClear>true</SearchOnClear>
		  <AutoCompleteMinSearchTermLength>1</AutoCompleteMinSearchTermLength>
		  <AutoCompleteDelay>300</AutoCompleteDelay>
		  <AutoComplete>true</AutoComplete>
		</SearchColumn>
	  </SearchColumns>
	</SearchTable>
  </Tables>
  <ResultTables>
	<ResultTable>
	  <Name>Personen</Name>
	  <Label>Personen</Label>
	  <Id>5618275f-f542-451c-890c-3aec00307271</Id>
	  <LabelVisible>false</LabelVisible>
	  <ResultColumns>
		<ResultColumn>
		  <Name>Name</Name>
		  <Label>Name</Label>
		  <DataTypeString>System.String</DataTypeString>
		  <IsPrimaryKey>false</IsPrimaryKey>
		  <TableName>Personen</TableName>
		  <Order>1</Order>
		  <Visible>true</Visible>
		</ResultColumn>
		<ResultColumn>
		  <Name>Vorname</Name>
		  <Label>Vorname</Label>
		  <DataTypeString>System.String</DataTypeString>
		  <IsPrimaryKey>false</IsPrimaryKey>
		  <TableName>Personen</TableName>
		  <Order>2</Order>
		  <Visible>true</Visible>
		</ResultColumn>
		<ResultColumn>
		  <Name>MI_PRINX</Name>
		  <Label>MI_PRINX</Label>
		  <DataTypeString>System.Int32</DataTypeString>
		  <IsPrimaryKey>true</IsPrimaryKey>
		  <TableName>Personen</TableName>
		  <Order>21</Order>
		  <Visible>false</Visible>
		</ResultColumn>
	  </ResultColumns>
	</ResultTable>
  </ResultTables>
</SearchData>]]></v>

            ' The land-register search is bound to rel1021, the join between Grundbuch and
            ' Personen; sort 4.
            AddMacro("Suche Grundbuch", rel1021, xml_grundbuch.Value.Trim, "^ALKIS", "ALKIS", "1446", 4, grp, ManagementData.MacroTypeEnum.SelectFrame, bl)

            'Kombisuche
            Dim xml_kombi = <v><![CDATA[<?xml version="1.0" encoding="utf-16"?>
<SearchData xmlns:xsi="http://www.w3.org/2001/XMLSchema-instance" xmlns:xsd="http://www.w3.org/2001/XMLSchema">
  <Name>Kombisuche</Name>
  <Layout>
	<LayoutType>SingleColumn</LayoutType>
	<Width>520</Width>
	<Height>500</Height>
  </Layout>
  <Advanced>
	<AutoComplete xsi:nil="true" />
	<AutoCompleteMinSearchTermLength>3</AutoCompleteMinSearchTermLength>
	<AutoCompleteDelay xsi:nil="true" />
	<SearchOnClear xsi:nil="true" />
	<CloseOnFilecard xsi:nil="true" />
  </Advanced>
  <Tables>
	<SearchTable>
	  <Name>Flurstücke</Name>
	  <Label>Flurstücke</Label>
	  <Id>78a7f1c8-3b1e-4fa2-9a95-ad313b1f927b</Id>
	  <LabelVisible>false</LabelVisible>
	  <SearchColumns>
		<SearchColumn>
		  <Name>Gemarkung</Name>
		  <Label>Gemarkung</Label>
		  <DataTypeString>System.String</DataTypeString>
		  <IsPrimaryKey>false</IsPrimaryKey>
		  <TableName>Flurstücke</TableName>
		  <Order>2</Order>
		  <SearchOperator>Like</SearchOperator>
		  <SearchOperatorVisible>true</SearchOperatorVisible>
		  <SearchControl>ComboBox</SearchControl>
		  <LabelVisible>true</LabelVisible>
		  <SearchOnClear>true</SearchOnClear>
		  <AutoCompleteMinSearchTermLength>1</AutoCompleteMinSearchTermLength>
		  <AutoCompleteDelay>300</AutoCompleteDelay>
		  <AutoComplete>true</AutoComplete>
		</SearchColumn>
		<SearchColumn>
		  <Name>Flurstück</Name>
		  <Label>Flurstück</Label>
		  <DataTypeString>System.String</DataTypeString>
		  <IsPrimaryKey>false</IsPrimaryKey>
		  <TableName>Flurstücke</TableName>
		  <Order>0</Order>
		  <SearchOperator>Like</SearchOperator>
		  <SearchOperatorVisible>true</SearchOperatorVisible>
		  <SearchControl>ComboBox</SearchControl>
		  <LabelVisible>true</LabelVisible>
		  <SearchOnClear>true</SearchOnClear>
		  <AutoCompleteMinSearchTermLength>1</AutoCompleteMinSearchTermLength>
		  <AutoCompleteDelay>300</AutoCompleteDelay>
		  <AutoComplete>true</AutoComplete>
		</SearchColumn>
		<SearchColumn>
		  <Name>Fläche</Name>
		  <Label>Fläche</Label>
		  <DataTypeString>System.Double</DataTypeString>
		  <IsPrimaryKey>false</IsPrimaryKey>
		  <TableName>Flurstücke</TableName>
		  <Order>4</Order>
		  <SearchOperator>Equals</SearchOperator>
		  <SearchOperatorVisible>true</SearchOperatorVisible>
		  <SearchControl>ComboBox</SearchControl>
		  <LabelVisible>true</LabelVisible>
		  <SearchOnClear>true</SearchOnClear>
		  <AutoCompleteMinSearchTermLength>1</AutoCompleteMinSearchTermLength>
		  <AutoCompleteDelay>300</AutoCompleteDelay>
		  <AutoComplete>true</AutoComplete>
		</SearchColumn>
	  </SearchColumns>
	</SearchTable>
	<SearchTable>
	  <Name>Tatsächliche_Nutzung_Flst</Name>
	  <Label>Tatsächliche_Nutzung_Flst</Label>
	  <Id>b93fed67-6198-4212-a972-e770b3c1581a</Id>
	  <LabelVisible>false</LabelVisible>
	  <SearchColumns>
		<SearchColumn>
		  <Name>Nutzungsart</Name>
		  <Label>Nutzungsart</Label>
		  <DataTypeString>System.String</DataTypeString>
		  <IsPrimaryKey>false</IsPrimaryKey>
		  <TableName>Tatsächliche_Nutzung_Flst</TableName>
		  <Order>0</Order>
		  <SearchOperator>Like</SearchOperator>
		  <SearchOperatorVisible>true</SearchOperatorVisible>
		  <SearchControl>ComboBox</SearchControl>
		  <LabelVisible>true</LabelVisible>
		  <SearchOnClear>true</SearchOnClear>
		  <AutoCompleteMinSearchTermLength>1</AutoCompleteMinSearchTermLength>
		  <AutoCompleteDelay>300</AutoCompleteDelay>
		  <AutoComplete>true</AutoComplete>
		</SearchColumn>
	  </SearchColumns>
	</SearchTable>
	<SearchTable>
	  <Name>Lagebezeichnung</Name>
	  <Label>Lagebezeichnung</Label>
	  <Id>019e1470-fa93-4feb-a379-70dca8ae69f2</Id>
	  <LabelVisible>false</LabelVisible>
	  <SearchColumns>
		<SearchColumn>
		  <Name>Lagebezeichnung</Name>
		  <Label>Lagebezeichnung</Label>
		  <DataTypeString>System.String</DataTypeString>
		  <IsPrimaryKey>false</IsPrimaryKey>
		  <TableName>Lagebezeichnung</TableName>
		  <Order>5</Order>
		  <SearchOperator>Like</SearchOperator>
		  <SearchOperatorVisible>true</SearchOperatorVisible>
		  <SearchControl>ComboBox</SearchControl>
		  <LabelVisible>true</LabelVisible>
		  <SearchOnClear>true</SearchOnClear>
		  <AutoCompleteMinSearchTermLength>1</AutoCompleteMinSearchTermLength>
		  <AutoCompleteDelay>300</AutoCompleteDelay>
		  <AutoComplete>true</AutoComplete>
		</SearchColumn>
		<SearchColumn>
		  <Name>Hausnummer</Name>
		  <Label>Hausnummer</Label>
		  <DataTypeString>System.String</DataTypeString>
		  <IsPrimaryKey>false</IsPrimaryKey>
		  <TableName>Lagebezeichnung</TableName>
		  <Order>6</Order>
		  <SearchOperator>Like</SearchOperator>
		  <SearchOperatorVisible>true</SearchOperatorVisible>
		  <SearchControl>ComboBox</SearchControl>
		  <LabelVisible>true</LabelVisible>
		  <SearchOnClear>true</SearchOnClear>
		  <AutoCompleteMinSearchTermLength>1</AutoCompleteMinSearchTermLength>
		  <AutoCompleteDelay>300</AutoCompleteDelay>
		  <AutoComplete>true</AutoComplete>
		</SearchColumn>
	  </SearchColumns>
	</SearchTable>
	<SearchTable>
	  <Name>Personen</Name>
	  <Label>Personen</Label>
	  <Id>5618275f-f542-451c-890c-3aec00307271</Id>
	  <LabelVisible>false</LabelVisible>
	  <SearchColumns>
		<SearchColumn>
		  <Name>Name</Name>
		  <Label>Name</Label>
		  <DataTypeString>System.String</DataTypeString>
		  <IsPrimaryKey>false</IsPrimaryKey>
		  <TableName>Personen</TableName>
		  <Order>0</Order>
		  <SearchOperator>Like</SearchOperator>
		  <SearchOperatorVisible>true</SearchOperatorVisible>
		  <SearchControl>ComboBox</SearchControl>
		  <LabelVisible>true</LabelVisible>
		  <SearchOnClear>true</SearchOnClear>
		  <AutoCompleteMinSearchTermLength>1</AutoCompleteMinSearchTermLength>
		  <AutoCompleteDelay>300</AutoCompleteDelay>
		  <AutoComplete>true</AutoComplete>
		</SearchColumn>
		<SearchColumn>
		  <Name>Vorname</Name>
		  <Label>Vorname</Label>
		  <DataTypeString>System.String</DataTypeString>
		  <IsPrimaryKey>false</IsPrimaryKey>
		  <TableName>Personen</TableName>
		  <Order>1</Order>
		  <SearchOperator>Like</SearchOperator>
		  <SearchOperatorVisible>true</SearchOperatorVisible>
		  <SearchControl>ComboBox</SearchControl>
		  <LabelVisible>true</LabelVisible>
		  <SearchOnClear>true</SearchOnClear>
		  <AutoCompleteMinSearchTermLength>1</AutoCompleteMinSearchTermLength>
		  <AutoCompleteDelay>300</AutoCompleteDelay>
		  <AutoComplete>true</AutoComplete>
		</SearchColumn>
	  </SearchColumns>
	</SearchTable>
  </Tables>
  <ResultTables>
	<ResultTable>
	  <Name>Flurstücke</Name>
	  <Label>Flurstücke</Label>
	  <Id>78a7f1c8-3b1e-4fa2-9a95-ad313b1f927b</Id>
	  <LabelVisible>true</LabelVisible>
	  <ResultColumns>
		<ResultColumn>
		  <Name>Gemarkung</Name>
		  <Label>Gemarkung</Label>
		  <DataTypeString>System.String</DataTypeString>
		  <IsPrimaryKey>false</IsPrimaryKey>
		  <TableName>Flurstücke</TableName>
		  <Order>1</Order>
		  <Visible>true</Visible>
		</ResultColumn>
		<ResultColumn>
		  <Name>Flurstück</Name>
		  <Label>Flurstück</Label>
		  <DataTypeString>System.String</DataTypeString>
		  <IsPrimaryKey>false</IsPrimaryKey>
		  <TableName>Flurstücke</TableName>
		  <Order>2</Order>
		  <Visible>true</Visible>
		</ResultColumn>
		<ResultColumn>
		  <Name>Lagebezeichnung</Name>
		  <Label>Lagebezeichnung</Label>
		  <DataTypeString>System.String</DataTypeString>
		  <IsPrimaryKey>false</IsPrimaryKey>
		  <Order>3</Order>
		  <Visible>true</Visible>
		</ResultColumn>
		<ResultColumn>
		  <Name>Fläche</Name>
		  <Label>Fläche</Label>
		  <DataTypeString>System.Double</DataTypeString>
		  <IsPrimaryKey>false</IsPrimaryKey>
		  <TableName>Flurstücke</TableName>
		  <Order>4</Order>
		  <Visible>true</Visible>
		</ResultColumn>
		<ResultColumn>
		  <Name>MI_PRINX</Name>
		  <Label>MI_PRINX</Label>
		  <DataTypeString>System.Int32</DataTypeString>
		  <IsPrimaryKey>true</IsPrimaryKey>
		  <TableName>Flurstücke</TableName>
		  <Order>15</Order>
		  <Visible>false</Visible>
		</ResultColumn>
	  </ResultColumns>
	</ResultTable>
  </ResultTables>
</SearchData>]]></v>

            ' The combined search spans Flurstücke, Tatsächliche_Nutzung_Flst, Lagebezeichnung and
            ' Personen, and rel1100 is the only relation built here whose links reach all four;
            ' sort 5.
            AddMacro("Suche Kombi", rel1100, xml_kombi.Value.Trim, "'ALKIS", "ALKIS", "1360", 5, grp, ManagementData.MacroTypeEnum.SelectFrame, bl)





            'Dialoge
            Dim dialogs = {"Anschrift", "Buchung", "Buchungsbezirke", "FlurstückeHistorischBuchung", "Gemarkungen", "Grundbuch", "Lagebezeichnung", "Lagebezeichnungskatalog", "Namensnummer", "Personen", "Straßenliste"}
            ' Each listed dialog table gets DustbinFunctionEnabled set to the string False; tables
            ' the group lacks are skipped, and a table that already has the key keeps its value.
            For Each item In dialogs
                AddTableMetaData(item, TableMetaDataKey.DustbinFunctionEnabled.ToString, False.ToString, grp, bl)
            Next

            bl.SaveChanges()

            'Die Standardmakros rausschmeißen.
            For Each item In bl.GetMacros(1, grp).Where(Function(m) m.Menu.IsEqual("ALKIS", True) Or m.Menu.IsEqual("ALKIS\Statistik", True)).ToList

                ' ToList materialises the matches before the loop, so deleting does not change the
                ' sequence being enumerated; macros whose menu equals ALKIS or ALKIS\Statistik are
                ' removed.
                bl.DeleteMacro(item.MacroID, True)
            Next

            bl.SaveChanges()

            '	Statistik-Abfragen
            '	Fläche pro Gemarkung
            '	Gesamtfläche
            '	Fläche pro Nutzungsart
            '	Fläche pro Gemarkung und Nutzung

            Dim ap = "" 'Fläching pro Gemarkung
            Dim getFl = "" 'Gesamtfläche
            Dim flNutzungsart = "" 'Fläche pro Nutzungsart
            Dim FlGemNutzung = "" 'Fläche pro Gemarkung und Nutzung
            ' Statistics SQL in the dialect of the Flurstücke table; each text still holds
            ' SP_GEOMETRY, which is replaced below with the real geometry column name. For a type
            ' not listed all four stay empty.
            Select Case vermtable.Type
                Case IGis.TableType.SqlServer
                    ' On SQL Server the per-district query is capped at 100 rows and the usage
                    ' queries at 1000; STArea gives each geometry's area before it is summed.
                    ap = "SELECT TOP(100) Gemarkung, Sum(Fläche) AS Buchfläche, sum(SP_GEOMETRY.STArea()) AS Grafikfläche FROM {Flurstücke} GROUP BY Gemarkung ORDER BY Gemarkung"
                    getFl = "SELECT Sum(Fläche) AS Buchfläche, sum(SP_GEOMETRY.STArea()) AS Grafikfläche FROM {Flurstücke}"
                    flNutzungsart = "SELECT TOP(1000) Nutzungsart, sum(SP_GEOMETRY.STArea()) AS Grafikfläche FROM {Tatsächliche_Nutzung_Flst} GROUP BY Nutzungsart ORDER BY Nutzungsart"
                    FlGemNutzung = "SELECT TOP(1000) Gemarkung, Nutzungsart, Beschreibung, sum(SP_GEOMETRY.STArea()) AS Grafikfläche FROM {Tatsächliche_Nutzung_Flst} GROUP BY Gemarkung, Nutzungsart, Beschreibung ORDER BY Gemarkung, Nutzungsart, Beschreibung"
                Case IGis.TableType.Oracle
                    ' SDO_AREA is given 0.005 as its tolerance argument.
                    ap = <![CDATA[select "GEMARKUNG", sum("FLÄCHE") as "BUCHFLÄCHE", sum(SDO_GEOM.SDO_AREA("SP_GEOMETRY", 0.005)) as "GRAFIKFLÄCHE" from {Flurstücke} group by "GEMARKUNG" order by "GEMARKUNG"]]>.Value
                    getFl = <![CDATA[select sum("FLÄCHE") as "BUCHFLÄCHE", sum(SDO_GEOM.SDO_AREA("SP_GEOMETRY", 0.005)) as "GRAFIKFLÄCHE" from {Flurstücke}]]>.Value
                    ' Oracle applies the row limit with Rownum in an outer select, so rows are
                    ' sorted in the subquery before the first 1000 are taken.
                    flNutzungsart = <![CDATA[select * from (select "NUTZUNGSART", sum(SDO_GEOM.SDO_AREA("SP_GEOMETRY", 0.005)) as "GRAFIKFLÄCHE" from {Tatsächliche_Nutzung_Flst} group by "NUTZUNGSART" order by "NUTZUNGSART") where Rownum <= 1000]]>.Value
                    FlGemNutzung = <![CDATA[select * from (select "GEMARKUNG", "NUTZUNGSART", "BESCHREIBUNG", sum(SDO_GEOM.SDO_AREA("SP_GEOMETRY", 0.005)) as "GRAFIKFLÄCHE" from {Tatsächliche_Nutzung_Flst} GROUP BY "GEMARKUNG", "NUTZUNGSART", "BESCHREIBUNG" order by "GEMARKUNG", "NUTZUNGSART", "BESCHREIBUNG") where Rownum <= 1000]]>.Value
                Case IGis.TableType.Postgres
                    ' Postgres uses ST_Area and a limit clause on the usage queries; the
                    ' per-district query has no row limit here.
                    ap = <![CDATA[select "Gemarkung", sum("Fläche") as "Buchfläche", sum(ST_Area("SP_GEOMETRY")) as "Grafikfläche" from {Flurstücke} group by "Gemarkung" order by "Gemarkung";]]>.Value
                    getFl = <![CDATA[select sum("Fläche") as "Buchfläche", sum(ST_Area("SP_GEOMETRY")) as "Grafikfläche" from {Flurstücke}]]>.Value
                    flNutzungsart = <![CDATA[select "Nutzungsart", sum(ST_Area("SP_GEOMETRY")) as "Grafikfläche" from {Tatsächliche_Nutzung_Flst} group by "Nutzungsart" order by "Nutzungsart" limit 1000]]>.Value
                    FlGemNutzung = <![CDATA[select "Gemarkung", "Nutzungsart", "Beschreibung", sum(ST_Area("SP_GEOMETRY")) as "Grafikfläche" from {Tatsächliche_Nutzung_Flst} GROUP BY "Gemarkung", "Nutzungsart", "Beschreibung" order by "Gemarkung", "Nutzungsart", "Beschreibung" limit 1000]]>.Value
            End Select

            ' The macro text is BeginSQL, the query with INTO Statistik_Gemarkungsfläche Noselect,
            ' EndSQL, then a Browse of that table, each on its own line. SP_GEOMETRY becomes the
            ' Flurstücke geometry column; e.g. a column GEOM gives sum(GEOM.STArea()) on SQL
            ' Server. These macros have no relation, button pad or icon and are sorted 1 to 4.
            AddMacro("Fläche pro Gemarkung", Nothing, $"BeginSQL{Environment.NewLine}{ap.Replace("SP_GEOMETRY", vermtable.GetGeometryColumnName)} INTO Statistik_Gemarkungsfläche Noselect{Environment.NewLine}EndSQL{Environment.NewLine}Browse * from Statistik_Gemarkungsfläche{Environment.NewLine}", "'ALKIS\Statistik", "", "", 1, grp, ManagementData.MacroTypeEnum.SQL, bl)
            AddMacro("Gesamtfläche", Nothing, $"BeginSQL{Environment.NewLine}{getFl.Replace("SP_GEOMETRY", vermtable.GetGeometryColumnName)} INTO Statistik_Gesamtfläche Noselect{Environment.NewLine}EndSQL{Environment.NewLine}Browse * from Statistik_Gesamtfläche{Environment.NewLine}", "'ALKIS\Statistik", "", "", 2, grp, ManagementData.MacroTypeEnum.SQL, bl)
            ' The usage-area queries take the geometry column of Tatsächliche_Nutzung_Flst instead
            ' of that of Flurstücke.
            AddMacro("Fläche pro Nutzungsart", Nothing, $"BeginSQL{Environment.NewLine}{flNutzungsart.Replace("SP_GEOMETRY", tblTatsaechlicheNutzung.GetGeometryColumnName)} INTO Statistik_Nutzungsart Noselect{Environment.NewLine}EndSQL{Environment.NewLine}Browse * from Statistik_Nutzungsart{Environment.NewLine}", "'ALKIS\Statistik", "", "", 3, grp, ManagementData.MacroTypeEnum.SQL, bl)
            AddMacro("Fläche pro Gemarkung und Nutzung", Nothing, $"BeginSQL{Environment.NewLine}{FlGemNutzung.Replace("SP_GEOMETRY", tblTatsaechlicheNutzung.GetGeometryColumnName)} INTO Statistik_Nutzungsart Noselect{Environment.NewLine}EndSQL{Environment.NewLine}Browse * from Statistik_Nutzungsart{Environment.NewLine}", "'ALKIS\Statistik", "", "", 4, grp, ManagementData.MacroTypeEnum.SQL, bl)

        Catch ex As Exception
            ' The error is shown rather than logged, and InitAlkis returns normally, so DoWork
            ' continues with the file's macros and metadata.
            ApplicationInfo.GetInfo.Message.Show(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Adds one metadata entry to the group's table with the given display name, or, for the key
    ''' primarykey in any casing, marks a column as primary key. Nothing is replaced: an existing
    ''' key or primary key leaves the table unchanged, and a missing table makes the call do
    ''' nothing.
    ''' </summary>
    Private Sub AddTableMetaData(tableDisplayName As String, key As String, value As String, valGroup As Group, context As ProjektManagementDataStoreBL)
        Dim tmKey = key
        Dim tmValue = value

        Dim tbl = context.GetTableByDisplayName(tableDisplayName, valGroup)
        If tbl Is Nothing = False Then
            tbl.TableMetaData.LazyLoad()
            tbl.ColumnInfo.LazyLoad()

            ' Keys are compared after ToLower, so PrimaryKey and PRIMARYKEY both take this branch.
            Select Case tmKey.ToLower
                Case "primarykey"
                    Dim count = (From c As ColumnInfo In tbl.ColumnInfo
                                 Where c.IsPrimaryKey Is Nothing = False AndAlso CBool(c.IsPrimaryKey) = True
                                 Select c).Count
                    ' Only a table with no primary-key column gets one, and only if exactly one
                    ' column name matches the value after ToLower; e.g. value INDEX1 matches
                    ' column index1, while two columns differing only in case give a count of 2
                    ' and nothing is set.
                    If count = 0 Then
                        count = tbl.ColumnInfo.Where(Function(c) c.Name.ToLower = tmValue.ToLower).Count
                        If count = 1 Then
                            Dim cinfo = tbl.ColumnInfo.Where(Function(c) c.Name.ToLower = tmValue.ToLower).First
                            cinfo.IsPrimaryKey = True
                        End If
                    End If
                Case Else
                    ' Existing entries are matched by key after ToLower; if one exists its value
                    ' is kept, not updated.
                    Dim count = (From m As TableMetaData In tbl.TableMetaData
                                 Where m.Key.ToLower = tmKey.ToLower).Count

                    If count = 0 Then
                        Dim tmd = context.CreateTableMetaData(tbl, tmKey, tmValue)
                        context.AddToTableMetaData(tmd)
                    End If
            End Select

            ' Saves whenever the table was found, even if nothing changed.
            context.SaveChanges()
        End If
    End Sub

    ''' <summary>
    ''' Creates one static label for the group, stores sort in its Sort field and saves at once, so
    ''' each label is written separately.
    ''' </summary>
    Private Sub AddStaticLabel(layerName As String, dataText As String, dataMax As Integer, dataSelect As String, dataShow As Boolean, sort As Integer, valGroup As Group, context As ProjektManagementDataStoreBL)
        Dim label = context.CreateStaticLabel(valGroup, layerName, dataText, dataMax, dataSelect, dataShow)
        label.Sort = sort
        context.AddStaticLabel(label)
        context.SaveChanges()
    End Sub

    ''' <summary>
    ''' Makes columnName the only primary-key column: each column's flag is set to whether its name
    ''' equals columnName, e.g. MI_PRINX true and index1 false become MI_PRINX false and index1
    ''' true. The = comparison does not fold case with ToLower the way AddTableMetaData does.
    ''' Nothing is saved here; the flags are written by the next SaveChanges on the same context.
    ''' </summary>
    Private Sub SetPrimaryKey(tableDisplayName As String, columnName As String, grp As Group, bl As ProjektManagementDataStoreBL)
        Dim tbl = bl.GetTableByDisplayName(tableDisplayName, grp)

        If tbl.IsNull = True Then Exit Sub

        tbl.ColumnInfo.LazyLoad
        Dim primaryKeys = From c As ColumnInfo In tbl.Columns
                          Select c

        For Each item In primaryKeys
            item.IsPrimaryKey = item.Name = columnName
        Next
    End Sub

    ''' <summary>
    ''' Creates and saves one relation with a new GUID. The link type is stored as its enum name,
    ''' e.g. LinkType.JOIN becomes "JOIN"; type is the grouping string such as ALKIS that InitAlkis
    ''' filters on, and order becomes Sort. The returned entity is what callers pass to
    ''' AddTableRelationLink.
    ''' </summary>
    Private Function AddTableRelation(sourceTable As Table, sourceColumnName As String, destinationTable As Table, destinationColumnName As String, relationType As Types.Search.LinkType, order As Integer, type As String, context As ProjektManagementDataStoreBL) As TableRelation
        Dim tblRel = New TableRelation With {.TableRelationID = Guid.NewGuid,
                                             .SourceTable = sourceTable,
                                             .SourceColumn = sourceColumnName,
                                             .DestinationTable = destinationTable,
                                             .DestinationColumn = destinationColumnName,
                                             .RelationType = relationType.ToString,
                                             .Type = type,
                                             .Sort = order
                                             }
        context.DataStore.AddToTableRelation(tblRel)
        ' Saving each relation right away also writes any deletes made earlier on the same
        ' context.
        context.SaveChanges()
        Return tblRel
    End Function

    ''' <summary>
    ''' Records childTr as the step with the given Order inside the multi-join parentTr; in
    ''' InitAlkis both relations come from AddTableRelation on the same context.
    ''' </summary>
    Private Function AddTableRelationLink(parentTr As TableRelation, childTr As TableRelation, order As Integer, context As ProjektManagementDataStoreBL) As TableRelationLink
        Dim link = New TableRelationLink With {.TableRelationLinkID = Guid.NewGuid,
                                               .TableRelationParent = parentTr,
                                               .TableRelationChild = childTr,
                                               .Order = order
                                               }

        context.DataStore.AddToTableRelationLink(link)
        context.SaveChanges()
        Return link
    End Function

    ''' <summary>
    ''' Creates a macro and a GroupMacro that ties it to grp, adds the link to the group's
    ''' collection and the macro to the store, then saves. grp is the group DoWork loaded through
    ''' this context, so both new records are tracked by it; tr may be Nothing, as for the
    ''' statistics macros.
    ''' </summary>
    Private Function AddMacro(name As String, tr As TableRelation, value As String, menu As String, buttonPad As String, icon As String, order As Integer, grp As ManagementData.Group, type As MacroTypeEnum, context As ProjektManagementDataStoreBL) As Macro
        Dim newMacro = New Macro With {.MacroID = Guid.NewGuid,
                                    .Name = name,
                                    .TableRelation = tr,
                                    .Text = value,
                                    .Sort = order,
                                    .Menu = menu,
                                    .ButtonPad = buttonPad,
                                    .Icon = icon,
                                    .Type = type
                                    }
        Dim gmacro = New GroupMacro With {.GroupMacroID = Guid.NewGuid,
                                          .Group = grp,
                                          .Macro = newMacro
                                          }

        grp.GroupMacro.Add(gmacro)
        context.DataStore.AddToMacro(newMacro)
        context.SaveChanges()
        Return newMacro
    End Function

    ''' <summary>
    ''' Shared, so a config file name can be tested without an instance; true if either check below
    ''' matches.
    ''' </summary>
    Public Shared Function IsAlkisOrAlk(cnfgFileName As String) As Boolean
        Return GroupInitBL.IsAlkis(cnfgFileName) OrElse GroupInitBL.IsAlk(cnfgFileName)
    End Function

    ''' <summary>
    ''' Tests only the file name without directory and extension with ContainsIC; e.g.
    ''' C:\ALKIS\daten.gcf yields daten and False, while ALKIS_Kreis.gcf yields ALKIS_Kreis and
    ''' True. Null or empty names give False.
    ''' </summary>
    Public Shared Function IsAlkis(cnfgFileName As String) As Boolean
        If String.IsNullOrEmpty(cnfgFileName) Then Return False
        Return System.IO.Path.GetFileNameWithoutExtension(cnfgFileName).ContainsIC("ALKIS")
    End Function

    ''' <summary>
    ''' Same test for the text ALK_ALB; e.g. Kreis_ALK_ALB.gcf counts as ALK but not as ALKIS, since
    ''' its name lacks ALKIS.
    ''' </summary>
    Public Shared Function IsAlk(cnfgFileName As String) As Boolean
        If String.IsNullOrEmpty(cnfgFileName) Then Return False
        Return System.IO.Path.GetFileNameWithoutExtension(cnfgFileName).ContainsIC("ALK_ALB")
    End Function

End Class
