' Declares the contract for a doubly linked chain whose nodes reach their neighbours, derive facts
' for the whole list such as first, last and count, and support lookup, insertion, moving and
' removal by position.
Namespace CynoDor

	Public Interface IVerkettungsZeiger
		Property Verkettungszeiger() As VerkettungsZeiger
	End Interface

	Public Interface IVerketterListe
		Inherits IVerkettungsZeiger
		ReadOnly Property FirstElement() As IVerketterKnoten
		ReadOnly Property LastElement() As IVerketterKnoten
		ReadOnly Property Count() As Integer
		Sub Remove()
	End Interface

	Public Interface IVerketterKnoten
		Inherits IVerketterListe
		ReadOnly Property Index() As Integer
		Property PreviousElement() As IVerketterKnoten
		Property NextElement() As IVerketterKnoten
		Function Contains(tmpElement As IVerketterKnoten) As Boolean
		Function Item(pos As Integer) As IVerketterKnoten
		Sub Insert(tmpElement As IVerketterKnoten, pos As Integer)
		Sub Move(newPos As Integer)
	End Interface

End Namespace
