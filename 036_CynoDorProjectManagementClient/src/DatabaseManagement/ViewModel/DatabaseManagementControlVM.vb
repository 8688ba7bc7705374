' Serves as the database management panel's view model on top of DbLinkControlVMBase, with the
' chosen settings entry held in DbPathModel. Choosing an entry refreshes it. The create command
' rejects an empty database name, checks the server connection and creates the management
' database. On success it shows a message and raises the DatabaseCreated notification.
Imports System.Windows.Forms
Imports CynoDor.Project.Management.Shared
Imports CynoDor.Project.ManagementData
Imports CynoDor.Shared.Error
Imports CynoDor.SharedUI.Windows.TaskDialog

Namespace DatabaseManagement.ViewModel

    Public Class DatabaseManagementControlVM
        Inherits DbLinkControlVMBase

#Region "Constructors"

#End Region

#Region "Properties"

        Public Overrides Property IntegratedSecurity As Boolean

        Private _selectedConfiguration As DatabaseSettingsViewItem

        Public Property DbPathModel As DatabaseSettingsViewItem
            Get
                Return _selectedConfiguration
            End Get
            Set
                ' A non-null entry is refreshed before the change notification, so bound views
                ' read the refreshed values.
                _selectedConfiguration = Value
                If Not _selectedConfiguration.IsNull Then
                    _selectedConfiguration.Refresh()
                End If

                RaisePropertyChanged(Function() DbPathModel)
            End Set
        End Property

        Private _checkDbMode As CheckButtonMode

        Public Property CheckDbMode As CheckButtonMode
            Get
                Return _checkDbMode
            End Get
            Set(value As CheckButtonMode)
                _checkDbMode = value
                RaisePropertyChanged(Function() CheckDbMode)
            End Set
        End Property

#End Region

#Region "Methods"

        Protected Overrides Sub ExecuteCreateCommand()
            ' The outer Finally restores the default cursor even if showing the error throws.
            Try

                Try
                    ' An empty name is rejected before the wait cursor appears. A null DbPathModel
                    ' passes this check, and the block below then does nothing.
                    If Not DbPathModel.IsNull AndAlso DbPathModel.DatabaseName.IsEmpty() Then
                        Throw New WarningException("Der Datenbankname darf nicht leer sein!")
                    End If

                    Cursor.Current = Cursors.WaitCursor


                    If Not DbPathModel.IsNull Then
                        If DbPathModel.CheckServerConnection Then

                            ' The success message and RaiseDatabaseCreated run only when both the
                            ' connection check and the creation return true.
                            If DbPathModel.AddManagementDatabase(False) Then
                                [Shared].Helper.MessageBoxOk("Die Datenbank wurde erfolgreich erstellt.", TaskDialogIcon.Information)
                                RaiseDatabaseCreated()
                            End If
                        End If
                    End If

                Catch e As Exception
                    Fehler.Message.Show(e)
                End Try

            Finally
                Cursor.Current = Cursors.Default
            End Try
        End Sub

        Private Sub SaveSettings()

            If Not DbPathModel.IsNull Then

                ' Settings are persisted only while an entry is selected.
                DbPathModel.SaveSettings()

            End If
        End Sub

#End Region

    End Class

End Namespace
