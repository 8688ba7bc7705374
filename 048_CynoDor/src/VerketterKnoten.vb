' Implements a doubly linked list in which every node also acts as the list handle. Positions,
' ends and length are not stored; they are recomputed by walking the Previous/Next links
' recursively. Each node lazily owns a VerkettungsZeiger holder that refers to one node of the
' chain, and Remove hands that reference to another node before unlinking. Add, Insert and Move
' build on Item and Contains, so every positional operation costs a walk along the chain.
Namespace CynoDor

Public Class VerketterKnoten(Of T As IVerketterKnoten)
    Implements IVerketterKnoten

#Region "Constants"
    Const WARN_ELEMET_BEREITS_IN_KETTE As String = "The list already contains this Element"
#End Region

#Region "Member"
    Dim mVerkettungszeiger As VerkettungsZeiger
    Dim mVorgaengerNode As VerketterKnoten(Of T)
    Dim mNachfolger As VerketterKnoten(Of T)

#End Region

#Region "public Property"

#End Region

#Region "public Sub&Functions"

    Public Sub New()

    End Sub
#End Region


#Region "Private Property"
    ''' <summary>
    ''' Created on first read and pointed at this node, so a node that was never linked reports
    ''' itself as its chain's anchor.
    ''' </summary>
    Public Property Verkettungszeiger() As VerkettungsZeiger Implements IVerkettungsZeiger.Verkettungszeiger
        Get
            If mVerkettungszeiger Is Nothing Then
                mVerkettungszeiger = New VerkettungsZeiger
                mVerkettungszeiger.VerketterKnoten = Me
            End If
            Return mVerkettungszeiger
        End Get
        Set(value As VerkettungsZeiger)

        End Set
    End Property

    Public Property PreviousElement As IVerketterKnoten Implements IVerketterKnoten.PreviousElement
        Get
            Return mVorgaengerNode
        End Get
        Set(ByVal Value As IVerketterKnoten)
            mVorgaengerNode = Value
        End Set
    End Property

    Public Property NextElement As IVerketterKnoten Implements IVerketterKnoten.NextElement
        Get
            Return mNachfolger
        End Get
        Set(ByVal Value As IVerketterKnoten)
            mNachfolger = Value
        End Set
    End Property

    ReadOnly Property FirstElement As IVerketterKnoten Implements IVerketterKnoten.FirstElement
        Get
            If PreviousElement Is Nothing Then
                Return Me
            Else
                Return PreviousElement.FirstElement
            End If
        End Get
    End Property
    ReadOnly Property LastElement As IVerketterKnoten Implements IVerketterKnoten.LastElement
        Get
            If NextElement Is Nothing Then
                Return Me
            Else
                Return NextElement.LastElement
            End If
        End Get
    End Property

    ''' <summary>
    ''' No length is stored. For a chain A-B-C the tail C has Index 2, giving 3, and each call walks
    ''' to the tail and then back to the head.
    ''' </summary>
    ReadOnly Property Count As Integer Implements IVerketterKnoten.Count
        Get
            Return LastElement.Index + 1
        End Get
    End Property

    ''' <summary>
    ''' The zero-based position is counted back through predecessors to the head, so every call is a
    ''' full walk.
    ''' </summary>
    ReadOnly Property Index As Integer Implements IVerketterKnoten.Index
        Get
            If PreviousElement Is Nothing Then
                Return 0
            Else
                Return PreviousElement.Index + 1
            End If
        End Get
    End Property
#End Region

#Region "Private Sub&Functions"

    ''' <summary>
    ''' Identity is checked by position. The node's index in its own chain selects the element at
    ''' that index in this chain, and the two are compared by hash code. An index past this chain's
    ''' end reports the node as absent.
    ''' </summary>
    Public Function Contains(Node As IVerketterKnoten) As Boolean Implements IVerketterKnoten.Contains
        Dim pos As Integer = Node.Index

        If pos > Count - 1 Then
            Return False
        End If
        Dim tmpVKnoten As VerketterKnoten(Of T) = Item(pos)
        If tmpVKnoten.GetHashCode = Node.GetHashCode Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Appends after the tail reached from this node, linking in both directions and passing on
    ''' this node's holder.
    ''' </summary>
    Public Sub Add(ByRef newElement As T)
        If Contains(newElement) Then
            Throw New System.NotImplementedException(WARN_ELEMET_BEREITS_IN_KETTE)
        Else
            Dim tmpLiEle As VerketterKnoten(Of T) = LastElement
            tmpLiEle.NextElement = newElement
            newElement.PreviousElement = tmpLiEle
            newElement.Verkettungszeiger = Verkettungszeiger
        End If
    End Sub

    ''' <summary>
    ''' Steps back or forward by comparing pos with each node's Index. pos must lie in 0..Count-1,
    ''' because a step past either end reaches an absent neighbour.
    ''' </summary>
    Public Function Item(pos As Integer) As IVerketterKnoten Implements IVerketterKnoten.Item
        Dim tmpPos As Integer = Index
        If tmpPos > pos Then
            Return PreviousElement.Item(pos)
        ElseIf tmpPos = pos Then
            Return Me
        ElseIf tmpPos < pos Then
            Return NextElement.Item(pos)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' The node at newPos is captured before unlinking and only serves as an entry into the
    ''' remaining chain. For A,B,C,D, moving A to 2: removal leaves B,C,D, and inserting at 2 places
    ''' A before D, giving B,C,A,D.
    ''' </summary>
    Public Sub Move(newPos As Integer) Implements IVerketterKnoten.Move
        If newPos = Index Then Return
        Dim tmpAfterElement As VerketterKnoten(Of T) = Item(newPos)
        Remove()
        tmpAfterElement.Insert(Me, newPos)
    End Sub

    ''' <summary>
    ''' The anchor is handed off first, while the neighbours are still linked. The neighbours are
    ''' then joined to close the gap.
    ''' </summary>
    Public Overloads Sub Remove() Implements IVerketterKnoten.Remove
        ManageVerkettungszeiger()

        If Not PreviousElement Is Nothing Then PreviousElement.NextElement = NextElement
        If Not NextElement Is Nothing Then NextElement.PreviousElement = PreviousElement

        'setting to Nothing is crucial to release a parent (important with updated DList)
        NextElement = Nothing
        PreviousElement = Nothing
        Verkettungszeiger = Nothing
    End Sub

    ''' <summary>
    ''' If the holder refers to this node, the head takes over, or the successor when this node is
    ''' the head. A lone node has no replacement.
    ''' </summary>
    Private Sub ManageVerkettungszeiger()
        'if it is the linking point of the Liste, than we need another element for this 
        If Verkettungszeiger.VerketterKnoten.GetHashCode() = Me.GetHashCode Then

            Dim replaceElement As VerketterKnoten(Of T) = FirstElement
            If replaceElement.GetHashCode = Me.GetHashCode Then
                replaceElement = NextElement
            End If
            If replaceElement IsNot Nothing Then
                replaceElement.Verkettungszeiger.VerketterKnoten = replaceElement
            End If
        End If
    End Sub

    ''' <summary>
    ''' When pos equals Count the node is appended through Add, so it must then be a T. Otherwise it
    ''' goes directly before the element at pos, and pos 0 makes it the new head.
    ''' </summary>
    Public Sub Insert(Node As IVerketterKnoten, pos As Integer) Implements IVerketterKnoten.Insert
        If Contains(Node) Then
            Throw New System.NotImplementedException(WARN_ELEMET_BEREITS_IN_KETTE)
        ElseIf pos = Count Then
            Add(DirectCast(Node, T))
        Else
            '3 Fälle : 1.) key kommt vor Index down 2.) key kommt nach Index up  3.) key kommt nach Index mehr als 1 Stelle 
            '(eigentlich können down und up immer zusammengelegt werden)
            Dim tmpAfterItem As VerketterKnoten(Of T) = Item(pos)
            If pos = 0 Then
                Node.PreviousElement = Nothing
            Else
                Node.PreviousElement = tmpAfterItem.PreviousElement
            End If
            Node.NextElement = tmpAfterItem
            If Not Node.PreviousElement Is Nothing Then Node.PreviousElement.NextElement = Node
            If Not Node.NextElement Is Nothing Then Node.NextElement.PreviousElement = Node
            Node.Verkettungszeiger = tmpAfterItem.Verkettungszeiger
        End If
    End Sub

#End Region
End Class

''' <summary>
''' Holds one node reference used as the chain's anchor, which ManageVerkettungszeiger reassigns
''' when that node is removed.
''' </summary>
Public Class VerkettungsZeiger

#Region "Member"
    Dim mVkListe As IVerketterKnoten
#End Region

#Region "public Property"

#End Region


    Public Sub New()

    End Sub

#Region "Private Property"
    Public Property VerketterKnoten As IVerketterKnoten
        Get
            Return mVkListe
        End Get
        Set(value As IVerketterKnoten)
            mVkListe = value
        End Set
    End Property
#End Region

End Class
End Namespace
