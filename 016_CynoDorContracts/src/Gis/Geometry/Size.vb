Option Strict On
Option Explicit On
Option Infer Off

Namespace Gis.Geometry
	''' <summary> Represents a size object in a 2DIM environment </summary>
	''' <version>2.00.002</version>
	''' <datecreated>2013-10-29</datecreated>
	''' <dateupdated>2013-11-13</dateupdated>
	<CLSCompliant(True)>
	Public Class Size
		''' <summary> X-Size </summary>
		Public Property X() As Double
			Get
				' Both sizes read 0 until set. Negative values are accepted, because the setters
				' do no checking.
				Return _X
			End Get
			Set(ByVal value As Double)
				_X = value
			End Set
		End Property

		''' <summary> Y-Size </summary>
		Public Property Y() As Double
			Get
				Return _Y
			End Get
			Set(ByVal value As Double)
				_Y = value
			End Set
		End Property

		Private _X As Double, _Y As Double

		''' <summary> Initializes a <see cref="Size">new instance of the Size object</see></summary>
		''' <version>2.00.002</version>
		''' <datecreated>2013-10-29</datecreated>
		''' <dateupdated>2013-11-13</dateupdated>
		Public Sub New()
		End Sub

		''' <summary> Initializes a <see cref="Size">new instance of the Size object based on two points</see></summary>
		''' <param name="X"> X-Size </param>
		''' <param name="Y"> Y-Size </param>
		''' <version>2.00.002</version>
		''' <datecreated>2013-10-29</datecreated>
		''' <dateupdated>2013-10-29</dateupdated>
		Public Sub New(ByVal x As Double, ByVal y As Double)
			' The constructor assigns through the properties, so setter logic also applies here.
			Me.X = x
			Me.Y = y
		End Sub
	End Class
End Namespace
