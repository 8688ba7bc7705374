Option Strict On
Option Explicit On
Option Infer Off

Namespace Gis.Geometry
	''' <summary> Represents a rectangle object in a 2DIM environment </summary>
	''' <version>2.00.005</version>
	''' <datecreated>2013-10-29</datecreated>
	''' <dateupdated>2015-02-12</dateupdated>
	<CLSCompliant(True)>
	Public Class Rectangle
		''' <summary> Upper left point </summary>
		Public X1 As Double
		''' <summary> Lower right point </summary>
		Public X2 As Double
		''' <summary> Upper left point </summary>
		Public Y1 As Double
		''' <summary> Lower right point </summary>
		Public Y2 As Double

		''' <summary> Gets the width of the rectangle </summary>
		Public ReadOnly Property Width As Double
			Get
				Return X2 - X1
			End Get
		End Property

		''' <summary> Gets the height of the rectangle </summary>
		Public ReadOnly Property Height As Double
			Get
				Return Y2 - Y1
			End Get
		End Property

		''' <summary> Initializes <see cref="Rectangle">A new instance of the Rectangle object</see>.</summary>
		''' <version>2.00.003</version>
		''' <datecreated>2013-10-29</datecreated>
		''' <dateupdated>2013-11-13</dateupdated>
		Public Sub New()
		End Sub

		''' <summary> Initializes <see cref="Rectangle">A new instance of the Rectangle object based on two points</see>.</summary>
		''' <param name="x1"> Upper left X-Position </param>
		''' <param name="y1"> Upper left Y-Position </param>
		''' <param name="x2"> Lower right X-Position </param>
		''' <param name="y2"> Lower right Y-Position </param>
		''' <version>2.00.003</version>
		''' <datecreated>2013-10-29</datecreated>
		''' <dateupdated>2013-11-13</dateupdated>
		Public Sub New(x1 As Double, y1 As Double, x2 As Double, y2 As Double)
			' The parameter order is x1, y1, x2, y2, which differs from the field declaration
			' order. For example, New(0, 0, 10, 5) sets X2 = 10 and Y2 = 5. No ordering between
			' the corners is enforced, and the values are stored exactly as passed.
			Me.X1 = x1
			Me.Y1 = y1
			Me.X2 = x2
			Me.Y2 = y2
		End Sub
	End Class
End Namespace
