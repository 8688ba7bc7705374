' Moves column descriptions between a source list and a destination list that the view shows as
' two list boxes. The view is expected to fill SelectedSourceColumns or
' SelectedDestinationColumns, and the two move commands then transfer those items and clear the
' selection. SetDestinationColumns preloads the destination from a comma-separated string of
' one-based sequence numbers. Every move adds an item to one collection before removing it from
' the other, and ViewModelInProgress is raised around each batch.
Imports CynoDor.SharedUI.ViewModel
Imports CynoDor.SharedUI.Commands
Imports System.Windows.Input
Imports CynoDor.Project.ManagementData
Imports System.Collections.ObjectModel

Namespace Manager.ViewModel

    Public Class MemoFieldChooserVM : Inherits ViewModelBase

        Public Property ViewModelInProgress As Boolean

        ''' <summary>
        ''' Filled from outside with the items to move; MoveToSelectedExecute empties it afterwards
        ''' so the same items are not moved again on the next run.
        ''' </summary>
        Public Property SelectedSourceColumns As List(Of ColumnInfo) = New List(Of ColumnInfo)

        Public Property SelectedDestinationColumns As List(Of ColumnInfo) = New List(Of ColumnInfo)

        Private _sourceColumns As ObservableCollection(Of ColumnInfo)
        ''' <summary>
        ''' Created on first read, so callers and bindings never see Nothing; the same collection
        ''' instance is returned for the lifetime of the view model.
        ''' </summary>
        Public ReadOnly Property SourceColumns As ObservableCollection(Of ColumnInfo)
            Get
                If _sourceColumns Is Nothing Then
                    _sourceColumns = New ObservableCollection(Of ColumnInfo)
                End If
                Return _sourceColumns
            End Get
        End Property


        Private _destinationColumns As ObservableCollection(Of ColumnInfo)
        Public ReadOnly Property DestinationColumns As ObservableCollection(Of ColumnInfo)
            Get
                If _destinationColumns Is Nothing Then
                    _destinationColumns = New ObservableCollection(Of ColumnInfo)
                End If
                Return _destinationColumns
            End Get
        End Property


        Private _moveToDestinationCommand As ICommand
        ''' <summary>
        ''' The command is built once and cached, so every binding shares one instance whose
        ''' can-execute check always allows execution.
        ''' </summary>
        Public ReadOnly Property MoveToDestinationCommand() As ICommand
            Get
                If _moveToDestinationCommand Is Nothing Then
                    _moveToDestinationCommand = New ViewModelCommand(Of MemoFieldChooserVM)(Me, Function(a) CanMoveToSelectedExecute(), AddressOf MoveToSelectedExecute)
                End If
                Return _moveToDestinationCommand
            End Get
        End Property

        Private Function CanMoveToSelectedExecute() As Boolean

            Return True
        End Function

        Private _moveToSourceCommand As ICommand
        Public ReadOnly Property MoveToSourceCommand() As ICommand
            Get
                If _moveToSourceCommand Is Nothing Then
                    _moveToSourceCommand = New ViewModelCommand(Of MemoFieldChooserVM)(Me, Function(a) CanMoveToSourceExecute(), AddressOf MoveToSourceExecute)
                End If
                Return _moveToSourceCommand
            End Get
        End Property

        Private Function CanMoveToSourceExecute() As Boolean

            Return True
        End Function

        ''' <summary>
        ''' If the selection list held the same column twice, it would be added to the destination
        ''' twice, but each Remove call takes out only one occurrence from the source.
        ''' </summary>
        Private Sub MoveToSelectedExecute()
            'mouse cursor busy
            ViewModelInProgress = True

            'Add selected Objects to the destination listbox
            For Each column In SelectedSourceColumns
                DestinationColumns.Add(column)
            Next

            'remove objects from sourcelistbox
            For Each column In SelectedSourceColumns
                SourceColumns.Remove(column)
            Next

            'Clear the List for the next run
            SelectedSourceColumns.Clear()
            'restore mouse cursor
            ViewModelInProgress = False

        End Sub

        ''' <summary>
        ''' Mirror of MoveToSelectedExecute with the roles of the two collections swapped.
        ''' </summary>
        Private Sub MoveToSourceExecute()
            'mouse cursor busy
            ViewModelInProgress = True

            'Add selected Objects to the source listbox
            For Each column In SelectedDestinationColumns
                SourceColumns.Add(column)
            Next

            'remove objects from destinationlistbox
            For Each column In SelectedDestinationColumns
                DestinationColumns.Remove(column)
            Next

            'Clear the List for the next run
            SelectedDestinationColumns.Clear()
            'restore mouse cursor
            ViewModelInProgress = False

        End Sub


        ''' <summary>
        ''' Input numbers are one-based and are matched against zero-based SequenceNumber values, so
        ''' "3,1" moves the columns with sequence numbers 2 and then 0, in that order. Numbers with
        ''' no matching column still in the source, including ones already moved, are skipped
        ''' silently.
        ''' </summary>
        Public Sub SetDestinationColumns(ByVal memofeldvalues As String)

            If Not String.IsNullOrEmpty(memofeldvalues) Then
                'mouse cursor busy
                ViewModelInProgress = True
                Dim mField As String() = memofeldvalues.Split(","c)
                For Each x As String In mField
                    Try
                        ' A non-numeric or empty piece, such as the middle of "1,,2", makes Parse
                        ' throw; the exception is logged and the loop goes on with the next piece.
                        Dim SequenceNumber As Integer = Integer.Parse(x) - 1

                        Dim SelectedColumns = From sc In SourceColumns
                                              Where sc.SequenceNumber = SequenceNumber
                                              Select sc

                        ' The query is deferred, so Count and each First re-run it against the
                        ' current SourceColumns. Adding before removing keeps the second First
                        ' finding the same column.
                        If SelectedColumns.Count > 0 Then
                            DestinationColumns.Add(SelectedColumns.First)
                            SourceColumns.Remove(SelectedColumns.First)
                        End If
                    Catch ex As Exception
                        Fehler.Protocol.Write(ex)
                    End Try
                Next
                'restore mouse cursor
                ViewModelInProgress = False
            End If

        End Sub


    End Class

End Namespace
