Imports System.Collections.Specialized
Imports System.IO
Imports CynoDor.Contracts
Imports CynoDor.Contracts.Collections
Imports CynoDor.Contracts.Data
Imports CynoDor.Contracts.Gis
Imports CynoDor.Contracts.Update.Config
Imports CynoDor.Contracts.Update.Model

Public Class Part016_ContractsTests

    Private Class Config
        Inherits ConfigBase
        Protected Overrides Function GetDefaultCommonConfig() As CommonConfig
            Return CommonConfig.Deserialize(Nothing)
        End Function
    End Class

    Private Class Item
        Implements IKeyObservableCollectionItem(Of String)
        Public Sub New(key As String)
            Me.Key = key
        End Sub
        Public ReadOnly Property Key As String Implements IKeyObservableCollectionItem(Of String).Key
    End Class

    Private Class Settings
        Implements IDbSettings
        Public ReadOnly Property Server As String Implements IDbSettings.Server
        Public ReadOnly Property Database As String Implements IDbSettings.Database
        Public ReadOnly Property UserName As String Implements IDbSettings.UserName
        Public ReadOnly Property Password As String Implements IDbSettings.Password
        Public ReadOnly Property IntegratedSecurity As Boolean Implements IDbSettings.IntegratedSecurity
        Public ReadOnly Property AdditionalParameters As New List(Of IDbSettings.DbParameter) Implements IDbSettings.AdditionalParameters
        Public ReadOnly Property AutoId As Integer Implements IDbSettings.AutoId
    End Class

    Private Shared Function TempFile() As String
        Return Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".xml")
    End Function

    <Fact>
    Public Sub CommonConfig_ReadsFileThenBytesThenDefaults()
        Dim file = TempFile()
        IO.File.WriteAllText(file, "<CommonConfig><ZipFileBaseName>Paket</ZipFileBaseName><Components>" &
                             "<Component><Name>Main</Name><DbVersionPrefix>DBUpdate</DbVersionPrefix></Component></Components></CommonConfig>")
        Try
            Dim fromFile = CommonConfig.Deserialize(file)
            Assert.Equal("Paket", fromFile.ZipFileBaseName)
            Assert.Equal("DBUpdate 8.0", fromFile.GetComponentByName("Main").GetDbVersionKey("8.0"))
            Assert.Null(fromFile.GetComponentByName("Fehlt"))

            CommonConfig.ConfigBytes = IO.File.ReadAllBytes(file)
            Assert.Equal("Paket", CommonConfig.Deserialize(file & ".fehlt").ZipFileBaseName)
        Finally
            CommonConfig.ConfigBytes = Nothing
            IO.File.Delete(file)
        End Try
        ' Neither file nor bytes: the built-in five components; of the two "Customer" the first wins.
        Dim defaults = CommonConfig.Deserialize(Nothing)
        Assert.Equal(5, defaults.Components.Count)
        Assert.Equal("Project", defaults.GetComponentByName("Customer").AppName)
    End Sub

    <Fact>
    Public Sub ConfigBase_NamesFilesIconsAndComponentsByDbKey()
        Dim cfg As New Config()
        Assert.Equal("Project 64", cfg.GetAppComponentName())
        Assert.Equal("UpdateProject.Customer_7.8To8.0.zip", cfg.GetFullyQualifiedFileName("", "Update", "Project", "Customer", "7.8", "8.0", "zip"))
        Assert.Equal(Path.Combine("dir", "UpdateProject_7.8To8.0.zip"), cfg.GetFullyQualifiedFileName("dir", "Update", "Project", Guid.Empty, "7.8", "8.0", "zip"))
        Assert.Equal("/CynoDor.Management;component/Images/CynoDor_16x16.png", cfg.GetIconSourcePath("Project 64"))
        Assert.Equal("x/compression.gif", cfg.GetIconSourcePath("Customer", "x"))
        Dim customer = cfg.GetComponentByName("Customer")
        Assert.False(customer.IsInstallable)
        Assert.Same(customer, cfg.GetComponentByDbVersionPrefix(customer.GetDbVersionKey("1.2").ToLower()))
        ' RibbonSdk's empty prefix takes every key no other prefix starts.
        Assert.Equal("RibbonSdk", cfg.GetComponentByDbVersionPrefix("Fremd 1.0").Name)
        ' A component read without a prefix is passed over.
        cfg.Components.Insert(0, New ComponentConfig With {.Name = "OhnePrefix"})
        Assert.Same(customer, cfg.GetComponentByDbVersionPrefix("CustUpdate 1.2"))
        Assert.Throws(Of NullReferenceException)(Function() cfg.GetFolder("Fehlt"))
    End Sub

    <Fact>
    Public Sub VersionInfoAndMetainfo_RoundTripThroughXml()
        Dim file = TempFile()
        Try
            VersionInfo.Serialize(file, New VersionInfo With {.Version = "8.0.1", .Type = "Full"})
            Assert.Contains("<Versioninfo", IO.File.ReadAllText(file))
            Dim version = VersionInfo.DeserializeFromXml(file)
            Assert.Equal("8.0.1", version.Version)
            Assert.Equal("Full", version.Type)

            Dim meta As New Metainfo With {.SourceVersion = "7.8", .TargetVersion = "8.0", .MessageTip = "Neu", .ReactivateHint = True}
            meta.FilesToDelete.AddRange({"a.dll", "b.dll"})
            Metainfo.Serialize(file, meta)
            Dim back = Metainfo.DeserializeFromXml(file)
            Assert.Equal({"a.dll", "b.dll"}, back.FilesToDelete)
            Assert.True(back.ReactivateHint)
            Assert.Equal("Neu", back.MessageTip)
        Finally
            IO.File.Delete(file)
        End Try
        Assert.Throws(Of FileNotFoundException)(Function() Metainfo.DeserializeFromXml(file))
    End Sub

    <Fact>
    Public Sub ObservableKeyCollection_KeepsKeysAndListInStepAndNotifies()
        Dim col As New ObservableKeyCollection(Of String, Item)()
        Dim actions As New List(Of NotifyCollectionChangedAction)
        AddHandler col.CollectionChanged, Sub(s, e) actions.Add(e.Action)
        Dim a As New Item("a")
        col.Add(a)
        col.Add(New Item("b"))
        Assert.Same(a, col("a"))
        ' A duplicate key throws before the list or its observers see the item.
        Assert.Throws(Of ArgumentException)(Sub() col.Add(New Item("a")))
        Assert.Equal(2, col.Count)
        Dim c As New Item("c")
        col("b") = c
        Assert.Same(c, col("b"))
        Assert.True(col.Remove("a"))
        Assert.False(col.ContainsKey("a"))
        Assert.Equal(1, col.Count)
        ' A key that is not there is not removed, also not through the dictionary's pairs.
        Assert.False(col.Remove("a"))
        Assert.False(DirectCast(col, ICollection(Of KeyValuePair(Of String, Item))).Remove(New KeyValuePair(Of String, Item)("a", a)))
        Assert.Equal("Add,Add,Replace,Remove", String.Join(",", actions))
    End Sub

    <Fact>
    Public Sub ObservableKeyCollection_IndexAndForEachGoByListOrder()
        Dim col As New ObservableKeyCollection(Of String, Item)()
        For Each k In {"a", "b", "c"}
            col.Add(New Item(k))
        Next
        col.Remove("a")
        col.Add(New Item("d"))
        Dim keys As New List(Of String)
        For Each it As Item In col
            keys.Add(it.Key)
        Next
        Assert.Equal("b,c,d", String.Join(",", keys))
        Assert.Equal("d", col(2).Key)
    End Sub

    <Fact>
    Public Sub Rectangle_WidthIsTheXExtentHeightTheYExtent()
        Dim r As New Geometry.Rectangle(1, 2, 11, 7)
        Assert.Equal(10.0, r.Width)
        Assert.Equal(5.0, r.Height)
    End Sub

    <Theory>
    <InlineData(IGis.TableType.MapInfo, False, True, False)>
    <InlineData(IGis.TableType.PostGis, False, False, True)>
    <InlineData(IGis.TableType.Unknown, True, False, False)>
    <InlineData(CType(7, IGis.TableType), False, False, True)>
    Public Sub TableType_IsUnsetIsMiIsDb(type As IGis.TableType, unset As Boolean, mi As Boolean, db As Boolean)
        Assert.Equal({unset, mi, db}, {type.IsUnset(), type.IsMi(), type.IsDb()})
    End Sub

    <Fact>
    Public Sub DbSettings_GetAndSetParameterIgnoreCase()
        Dim settings As New Settings()
        Assert.Equal("std", settings.GetParameter("Port", "std"))
        Assert.Equal("std", CType(Nothing, IDbSettings).GetParameter("Port", "std"))
        settings.SetParameter("Port", "5432")
        settings.SetParameter("PORT", "5433")
        Assert.Single(settings.AdditionalParameters)
        Assert.Equal("5433", settings.GetParameter("port", "std"))
        ' A found parameter gives its value even when that is Nothing.
        settings.SetParameter("Port", Nothing)
        Assert.Null(settings.GetParameter("Port", "std"))
    End Sub

End Class
