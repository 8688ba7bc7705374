' Stores the inherited update-check Info (an UpdateServiceInfo) in the project management database
' and loads it back. SaveServiceInfoInDb serializes Info to XML and inserts the row or overwrites
' the existing one. RefreshServiceInfo deserializes the stored row into _Info; if there is no row,
' it first creates and stores a freshly initialized Info. CompleteInstallation resets LastCheck
' and then saves. Both directions share one serializer.
Imports System.Xml.Serialization
Imports CynoDor.Project.ManagementData

''' <summary>
''' Keeps the update-check info as XML in a single CynoDorMetaData row with the key "UpdateCheck".
''' Each call opens and disposes its own data store.
''' </summary>
Public Class CynoDorUpdateInfo
    Inherits CynoDor.UpdateBaseLib.Model.ClientCynoDorInfo

    ''' <summary>
    ''' Built on first use and then reused; the nested types of UpdateServiceInfo are passed as
    ''' extra known types so that members typed with them can be written and read.
    ''' </summary>
    Private Shared ReadOnly _serializer As New Lazy(Of XmlSerializer)(Function() New XmlSerializer(GetType(CynoDor.UpdateBaseLib.Model.UpdateServiceInfo), GetType(CynoDor.UpdateBaseLib.Model.UpdateServiceInfo).GetNestedTypes))

    Sub CompleteInstallation()
        ' LastCheck is reset before saving, so the stored row carries the reset value.
        MyBase.Info.LastCheck = Nothing
        SaveServiceInfoInDb()
    End Sub

    Public Overrides Sub SaveServiceInfoInDb()
        Using metaDataStore = New CynoDor_ProjektManagementDataStore(ApplicationInfo.GetInfo.CynoDorConfigConnectionInfo.EntityConnectionString)

            Dim cntInt = metaDataStore.CynoDorMetaData.Count(Function(m) m.Key = "UpdateCheck")
            ' If no row exists yet, a new row is stored with the current info. cntInt stays 0, so
            ' the update branch below does not run.
            If cntInt = 0 Then
                metaDataStore.AddToCynoDorMetaData(CynoDorMetaData.CreateCynoDorMetaData(Guid.NewGuid, "UpdateCheck", GetXmlFromInfo))
                metaDataStore.SaveChanges()
            End If

            ' If several rows have the key, only the first one returned is overwritten.
            If cntInt >= 1 Then
                Dim meta = (From m In metaDataStore.CynoDorMetaData
                           Where m.Key = "UpdateCheck"
                           Select m).First
                meta.Value = GetXmlFromInfo()
                metaDataStore.SaveChanges()
            End If


        End Using
    End Sub

    ''' <summary>
    ''' Replaces _Info with a new initialized instance before storing it, so after a refresh on an
    ''' empty table _Info is that fresh instance.
    ''' </summary>
    Private Sub AddNewServiceInfoInDb(ByVal metaDataStore As CynoDor_ProjektManagementDataStore)
        _Info = New CynoDor.UpdateBaseLib.Model.UpdateServiceInfo
        _Info.Init()
        Dim meta = CynoDorMetaData.CreateCynoDorMetaData(Guid.NewGuid, "UpdateCheck", GetXmlFromInfo)
        metaDataStore.AddToCynoDorMetaData(meta)
        metaDataStore.SaveChanges()
    End Sub

    ''' <summary>
    ''' The info as XML without declaration (RefreshServiceInfo reads it back from ASCII bytes).
    ''' </summary>
    Private Function GetXmlFromInfo() As String
        Dim serializer = _serializer.Value
        Using writer As New IO.StringWriter()
            Using xmlWriter = System.Xml.XmlWriter.Create(writer, New System.Xml.XmlWriterSettings With {.OmitXmlDeclaration = True})
                serializer.Serialize(xmlWriter, _Info)
            End Using
            Return writer.ToString()
        End Using
    End Function

    Public Overrides Sub RefreshServiceInfo()
        Using metaDataStore = New CynoDor_ProjektManagementDataStore(ApplicationInfo.GetInfo.CynoDorConfigConnectionInfo.EntityConnectionString)

            Dim cntInt = metaDataStore.CynoDorMetaData.Count(Function(m) m.Key = "UpdateCheck")
            ' cntInt is not recounted after the insert, so the read branch below is skipped on
            ' that call.
            If cntInt = 0 Then
                AddNewServiceInfoInDb(metaDataStore)
            End If

            If cntInt >= 1 Then
                Dim meta = (From m In metaDataStore.CynoDorMetaData
                           Where m.Key = "UpdateCheck"
                           Select m).First

                ' Encoding.ASCII turns any non-ASCII character in the stored text into '?' before
                ' parsing.
                Dim byteArray As Byte() = System.Text.Encoding.ASCII.GetBytes(meta.Value)
                Dim stream = New IO.MemoryStream(byteArray)
                Dim serializer = _serializer.Value
                ' TryCast leaves _Info as Nothing if the root element deserializes to another
                ' type; malformed XML makes Deserialize throw instead.
                _Info = TryCast(serializer.Deserialize(stream), CynoDor.UpdateBaseLib.Model.UpdateServiceInfo)
                stream.Close()

            End If

        End Using
    End Sub

End Class
