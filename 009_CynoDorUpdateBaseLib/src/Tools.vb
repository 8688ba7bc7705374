''' <summary>
''' PrepareFileForMove takes an existing file and clears its read-only, hidden and system flags,
''' then returns whether it had been read-only; a missing file returns False and is left untouched.
''' The attributes are read again after IsReadOnly is cleared, so the hidden and system changes
''' build on that cleared state. FollowUpFileAfterMove takes that returned flag and sets read-only
''' on the given path if a file exists there. Hidden and system are never restored.
''' </summary>
Public Class Tools

  Public Shared Function PrepareFileForMove(ByVal fileName As String) As Boolean
    Dim wasReadOnly As Boolean

    If IO.File.Exists(fileName) Then
      Dim fi As New IO.FileInfo(fileName)
      wasReadOnly = fi.IsReadOnly
      If fi.IsReadOnly Then
        fi.IsReadOnly = False
      End If

      Dim changedAttributes As Boolean = False
      Dim attributes As IO.FileAttributes = IO.File.GetAttributes(fileName)
      If (attributes And IO.FileAttributes.Hidden) = IO.FileAttributes.Hidden Then
        attributes = attributes And Not IO.FileAttributes.Hidden
        changedAttributes = True
      End If
      If (attributes And IO.FileAttributes.System) = IO.FileAttributes.System Then
        attributes = attributes And Not IO.FileAttributes.System
        changedAttributes = True
      End If
      If changedAttributes Then
        IO.File.SetAttributes(fileName, attributes)
      End If
    Else
      wasReadOnly = False
    End If

    Return wasReadOnly
  End Function

  Public Shared Sub FollowUpFileAfterMove(ByVal fileName As String, ByVal readonlyFlag As Boolean)
    Dim fi As New IO.FileInfo(fileName)
    If fi.Exists Then
      fi.IsReadOnly = readonlyFlag
    End If
  End Sub

End Class
