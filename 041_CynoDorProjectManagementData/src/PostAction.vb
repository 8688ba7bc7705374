''' <summary>
''' Pairs a status text with a callback; set UpdateAction before calling DoAction, which invokes it.
''' </summary>
Public Class PostAction

	Private _UpdateAction As Action

	Public WriteOnly Property UpdateAction As Action
		Set(value As Action)
			_UpdateAction = value
		End Set
	End Property

	Property StatusText As String

	Public Sub DoAction()
		_UpdateAction.Invoke()
	End Sub

End Class
