Option Strict On
Option Explicit On
Option Infer Off

Namespace Gis.Geometry
	''' <summary> Represents a point object in a 2DIM environment </summary>
	''' <version>2.00.002</version>
	''' <datecreated>2013-10-29</datecreated>
	''' <dateupdated>2013-11-13</dateupdated>
	<CLSCompliant(True)>
	Public Class Point
		''' <summary> X-Position </summary>
		Public Property X() As Double
			Get
				' Both coordinates read 0 until set, so the parameterless constructor yields the
				' point (0, 0).
				Return _X
			End Get
			Set(ByVal value As Double)
				_X = value
			End Set
		End Property

		''' <summary> Y-Position </summary>
		Public Property Y() As Double
			Get
				Return _Y
			End Get
			Set(ByVal value As Double)
				_Y = value
			End Set
		End Property

		Private _X As Double, _Y As Double

		''' <summary> Initialize a new instance of the Point object</summary>
		''' <version>2.00.002</version>
		''' <datecreated>2013-10-29</datecreated>
		''' <dateupdated>2013-11-13</dateupdated>
		Public Sub New()
		End Sub

		''' <summary> Initialize a new instance of the Point object</summary>
		''' <param name="X"> X-Position </param>
		''' <param name="Y"> Y-Position </param>
		''' <version>2.00.002</version>
		''' <datecreated>2013-10-29</datecreated>
		''' <dateupdated>2013-10-29</dateupdated>
		Public Sub New(ByVal x As Double, y As Double)
			' The constructor assigns through the properties, so any logic later added to the
			' setters also runs at construction.
			Me.X = x
			Me.Y = y
		End Sub
	End Class
End Namespace
