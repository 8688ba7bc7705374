' Holds a view model that validates a proposed interface name through IDataErrorInfo, rejecting
' blank names and names already in a supplied list, alongside a window view model class with no
' members. Bindings call the indexer with a property name, and only "NewInterfaceName" is checked.
Imports System.ComponentModel
Imports CynoDor.Data.Shared.Models
Imports CynoDor.SharedUI.Command
Imports CynoDor.SharedUI.ViewModel
Imports CynoDor.Project.Management.Client.UserManagement.Models
Imports CynoDor.Project.Management.Client.UserManagement.Shared

Namespace UserManagement.ViewModel

    Public Class UserAddressConfigWindowVM


    End Class

    Public Class NewUserInterfaceVM
        Inherits ViewModelBase
        Implements IDataErrorInfo


        ''' <summary>
        ''' The list is kept by reference, so names the caller adds to it later also count as
        ''' duplicates.
        ''' </summary>
        Private mInterfaceNamesList As List(Of String)
        Private mNewInterfaceName As String
        Private message As String = String.Empty

        Sub New(interfaceNamesList As List(Of String), defaultName As String)
            Me.mInterfaceNamesList = interfaceNamesList
            Me.NewInterfaceName = defaultName
        End Sub

        Public Property NewInterfaceName As String
            Get
                Return mNewInterfaceName
            End Get
            Set(value As String)
                mNewInterfaceName = value
            End Set
        End Property

        Public ReadOnly Property [Error] As String Implements IDataErrorInfo.Error
            Get
                ' An empty column name matches no case, so Error always returns an empty string.
                Return Me(String.Empty)
            End Get
        End Property

        Default Public ReadOnly Property Item(columnName As String) As String Implements IDataErrorInfo.Item
            Get
                Select Case columnName
                    Case "NewInterfaceName"

                        ' The Nothing test runs first so Trim is never called on Nothing, and
                        ' whitespace-only names like "  " count as empty.
                        If NewInterfaceName Is Nothing OrElse String.IsNullOrEmpty(NewInterfaceName.Trim) Then

                            message = "Der Name darf nicht leer sein!"
                            Return message
                        End If

                        ' Contains compares exactly, so "Eth0" is not a duplicate of "eth0", and "
                        ' eth0" with a leading space also passes.
                        If mInterfaceNamesList.Contains(NewInterfaceName) Then
                            message = "Der Name ist schon vorhanden!"

                            Return message
                        End If
                End Select

                Return String.Empty
            End Get
        End Property

    End Class

End Namespace
