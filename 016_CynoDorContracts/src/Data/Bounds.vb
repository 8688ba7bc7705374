Option Explicit On
Option Strict On
Option Infer Off

Namespace Data
	''' <summary>
	''' Represents MethodGeometry Extent
	''' </summary>
	<CLSCompliant(True)>
	Public Class Bounds
		''' <summary>
		''' Minimum X Position
		''' </summary>
		Public Property MinX As Double

		''' <summary>
		''' Minimum Y Position
		''' </summary>
		Public Property MinY As Double
		''' <summary>
		''' Maximum X Position
		''' </summary>
		Public Property MaxX As Double

		''' <summary>
		''' Maximum Y Position
		''' </summary>
		Public Property MaxY As Double

	End Class
End Namespace
