Imports CynoDor.Project.ManagementData

Public Class PathBL
    Inherits BaseBL

#Region "ctor"
    Public Sub New(ByVal pm As CynoDor_ProjektManagementDataStore)
        MyBase.New(pm)
    End Sub
#End Region

#Region "properties"

    ''' <summary>
    ''' Gibt ein Dateipfad-Objekt anhand der ID zurück
    ''' </summary>
    ''' <param name="path"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetFilePath(ByVal path As FilePath) As FilePath
        Return (From p In DataStore.FilePath Where p.FilePathID = path.FilePathID Select p).FirstOrDefault
    End Function

    ''' <summary>
    ''' Gibt ein Dateipfad-Objekt anhand des Namens zurück
    ''' </summary>
    ''' <param name="name"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetFilePath(ByVal name As String) As FilePath
        Return (From p In DataStore.FilePath Where p.Name = name Select p).FirstOrDefault
    End Function

#End Region

#Region "Methods"

    ''' <summary>
    ''' Legt ein neues Pfad-Objekt an
    ''' </summary>
    ''' <param name="name"></param>
    ''' <param name="networkPath"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CreateFilePath(ByVal name As String, ByVal networkPath As String) As FilePath

        Return FilePath.CreateFilePath(System.Guid.NewGuid, name, networkPath)

    End Function

    ''' <summary>
    ''' Fügt ein Pfad zu Pfade hinzu
    ''' </summary>
    ''' <param name="filePath"></param>
    ''' <param name="saveChanges"></param>
    ''' <remarks></remarks>
    Public Sub AddToFilePath(ByVal filePath As FilePath, ByVal saveChanges As Boolean)

        DataStore.AddToFilePath(filePath)
        If saveChanges = True Then DataStore.SaveChanges()

    End Sub

    ''' <summary>
    ''' Ensures a "Programmpfad" record exists, creating it from the application folder if
    ''' missing, then requires CynoDor.exe under its network path or, failing that, its local
    ''' path.
    ''' </summary>
    Public Sub CheckAppPath()

        Dim path = GetFilePath("Programmpfad")
        If path Is Nothing Then

            ' Max over an empty table yields no value, so the count guard keeps max at 0 and
            ' the first record gets ID 1.
            Dim count = (From f In DataStore.FilePath Select f.CynoDorPathID).Count
            Dim max As Integer = 0
            If count > 0 Then max = (From f In DataStore.FilePath Select f.CynoDorPathID).Max.Value
            path = CreateFilePath("Programmpfad", ApplicationInfo.GetInfo.AppPath)
            path.Description = String.Format("automatisch angelegt am {0}", Date.Now.ToShortDateString)
            ' Next ID after the highest in use, e.g. existing IDs 3 and 7 give 8.
            path.CynoDorPathID = max + 1

            ' Saved at once, so the next lookup by name finds this record instead of creating
            ' another.
            AddToFilePath(path, True)

        End If

        Dim checkFilePath As String = IO.Path.Combine(path.NetworkPath, "CynoDor.exe")
        ApplicationInfo.GetInfo.Debug.Write(String.Format("Überprüfe Pfad {0}.", checkFilePath), "CheckAppPath")
        ' The network path wins. LocalPath is tried only when the exe is missing there and
        ' LocalPath is set.
        If IO.File.Exists(checkFilePath) Then

        ElseIf Not String.IsNullOrEmpty(path.LocalPath) Then

            checkFilePath = IO.Path.Combine(path.LocalPath, "CynoDor.exe")

        End If

        ' If LocalPath is empty, this still tests the network path, so the exception follows
        ' whenever no candidate holds the exe.
        If IO.File.Exists(checkFilePath) = False Then Throw New Exception(String.Format("In der Pfadverwaltung ist kein gültiger Pfad mit der Bezeichnung {0} definiert.{1}Der Pfad muss auf das CynoDor Verzeichnis verweisen.{1}Bitte wenden Sie sich an Ihren Administrator.", "Programmpfad".Highlight, Environment.NewLine))

    End Sub

#End Region

End Class
