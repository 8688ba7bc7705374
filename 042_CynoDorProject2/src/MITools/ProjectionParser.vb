' Parses a MapInfo projection file into named categories of coordinate systems, each entry
' carrying an EPSG number. The file path is asked from MapInfo on first use. Reading
' CoordSysCategories parses the file once and caches the result. CoordSysMembers builds on that
' list to give a flat list in which each member points back to its category. The nested classes
' are the plain data holders that the tree view models consume.
Imports CynoDor.Gis
Imports CynoDor.Gis.MapInfo
Namespace MITools
Public Class ProjectionParser

    ''' <summary>
    ''' Cached path. If AppGis is not a MapInfo Application, the value stays Nothing and every read
    ''' repeats the lookup.
    ''' </summary>
    Private _projectionFile As String
    Private ReadOnly Property ProjectionFile As String
        Get
            If ObjectExtensions.IsNull(_projectionFile) Then
                Dim app As Gis.MapInfo.Application = TryCast(Info.AppGis, Gis.MapInfo.Application)
                If ObjectExtensions.IsNotNull(app) Then
                    _projectionFile = app.MiEval("LocateFile$(6)", True)
                End If
            End If
            Return _projectionFile
        End Get
    End Property

    ''' <summary>
    ''' Parsed once on first read, and later reads return the same list instance.
    ''' </summary>
    Private _coordSysCategories As List(Of CoordSysCategory)
    Public ReadOnly Property CoordSysCategories As List(Of CoordSysCategory)
        Get
            If _coordSysCategories Is Nothing Then
                _coordSysCategories = GetCoordSysCategories()
            End If
            Return _coordSysCategories
        End Get
    End Property

    Private _coordSysMembers As List(Of CoordSysMember)
    Public ReadOnly Property CoordSysMembers As List(Of CoordSysMember)
        Get
            If _coordSysMembers Is Nothing Then
                _coordSysMembers = GetCoordSysMembers()
            End If
            Return _coordSysMembers
        End Get
    End Property

    ''' <summary>
    ''' Lines are trimmed. A line starting with "--- opens a new category. Any other line starting
    ''' with a quote adds a member to the latest category, and all other lines are ignored.
    ''' </summary>
    Private Function GetCoordSysCategories() As List(Of CoordSysCategory)

        Dim categories As New List(Of CoordSysCategory)
        Dim category As CoordSysCategory = Nothing

        ' The file is decoded as Windows code page 1252.
        Using rd As New System.IO.StreamReader(ProjectionFile, System.Text.Encoding.GetEncoding(1252))
            Dim line As String = rd.ReadLine
            While line IsNot Nothing
                line = line.Trim
                If line.StartsWithIC("""---") Then
                    ' The name is the text between "--- and ---"; for example "---World---" gives
                    ' the category "World".
                    Dim cat As String = line.Substring(line.IndexOf("""---") + 4)
                    cat = cat.Substring(0, cat.IndexOf("---""")).Trim
                    category = New CoordSysCategory With {.Name = cat}
                    categories.Add(category)
                ElseIf line.StartsWithIC("""") Then
                    ' Member lines that come before the first category header are dropped.
                    If category Is Nothing Then
                    Else
                        ' The member text runs from after the opening quote to the next quote; for
                        ' example "Zone A \p1234", ... gives "Zone A \p1234".
                        Dim member As String = line.Substring(1)
                        Dim iend As Integer = member.IndexOf("""")
                        member = member.Substring(0, iend).Trim
                        Dim iepsg As Integer = member.IndexOf("\p")
                        Dim epsg As Integer = 0
                        ' A \p marker splits the text into name and number, so "Zone A \p1234"
                        ' gives Name "Zone A" and EPSG 1234. With no marker, or text that does not
                        ' parse, EPSG stays 0.
                        If iepsg >= 0 Then
                            Integer.TryParse(member.Substring(iepsg + 2), epsg)
                            member = member.Substring(0, iepsg).Trim
                        End If
                        Dim coordSysMember As New CoordSysMember With {.Name = member, .EPSG = epsg}
                        category.CoordSysMembers.Add(coordSysMember)
                    End If
                End If
                line = rd.ReadLine
            End While
        End Using
        Return categories
    End Function

    ''' <summary>
    ''' New member objects are created so that Category can be set. The originals inside each
    ''' category's list keep Category as Nothing.
    ''' </summary>
    Private Function GetCoordSysMembers() As List(Of CoordSysMember)
        Dim members As New List(Of CoordSysMember)
        For Each cat As CoordSysCategory In CoordSysCategories
            For Each member As CoordSysMember In cat.CoordSysMembers
                members.Add(New CoordSysMember With {.Name = member.Name, .EPSG = member.EPSG, .Category = cat})
            Next
        Next
        Return members
    End Function

    Public Class CoordSysCategory
        Public Property Name As String
        ''' <summary>
        ''' Each category starts with its own empty list, so parsing can add members without a null
        ''' check.
        ''' </summary>
        Public Property CoordSysMembers As New List(Of CoordSysMember)
    End Class

    Public Class CoordSysMember
        Public Property Name As String
        Public Property EPSG As Integer
        Public Property Category As CoordSysCategory
    End Class

End Class
End Namespace
