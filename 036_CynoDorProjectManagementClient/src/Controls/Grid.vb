' Grid subclass whose rows and columns can be assigned as a whole from a GridLengthCollection.
' Each assignment rebuilds the matching definitions, one per GridLength.
Imports System.Windows
Imports System.Windows.Controls

Namespace Controls
Public Class Grid
    Inherits System.Windows.Controls.Grid

    ''' <summary>
    ''' Definitions are built only when the property is assigned. Later changes to the same
    ''' collection object do not alter the rows.
    ''' </summary>
    Public Property Rows() As GridLengthCollection
        Get
            Return m_Rows
        End Get
        Set
            m_Rows = Value
            ' Assigning Nothing leaves the grid with no row definitions.
            RowDefinitions.Clear()
            If m_Rows Is Nothing Then
                Return
            End If
            For Each length As GridLength In m_Rows
                RowDefinitions.Add(New RowDefinition() With { _
                    .Height = length _
                })
            Next
        End Set
    End Property
    Private m_Rows As GridLengthCollection

    Public Property Columns() As GridLengthCollection
        Get
            Return m_Columns
        End Get
        Set
            m_Columns = Value
            ' Each assignment replaces all column definitions with one per length; Nothing leaves
            ' no columns.
            ColumnDefinitions.Clear()
            If m_Columns Is Nothing Then
                Return
            End If
            For Each length As GridLength In m_Columns
                ColumnDefinitions.Add(New ColumnDefinition() With { _
                    .Width = length _
                })
            Next
        End Set
    End Property
    Private m_Columns As GridLengthCollection

End Class
End Namespace
