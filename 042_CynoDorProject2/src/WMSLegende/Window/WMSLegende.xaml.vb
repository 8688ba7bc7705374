' Code-behind that sets a new WmsLegendeVm as the DataContext and exports a legend to the GIS on
' button click. The handler renders the legend panel to a temp bitmap and opens it as a raster
' window, and errors are shown through Fehler.Message.
Imports System.Windows

Namespace WMSLegende.Window
	''' <summary>
	''' Interaktionslogik für WMSLegende.xaml
	''' </summary>
	Public Class WMSLegende

		Public Sub New()

			' Dieser Aufruf ist für den Designer erforderlich.
			InitializeComponent()

			' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
			Me.DataContext = Viewmodel
		End Sub

		Private ReadOnly Property Viewmodel As CynoDor.Project2.WMSLegende.ViewModel.WmsLegendeVm = New CynoDor.Project2.WMSLegende.ViewModel.WmsLegendeVm


		Private Sub ButtonBase_OnClick(sender As Object, e As RoutedEventArgs)
			Dim btn As Controls.Button = sender
			Try
				' Hidden so the button is not drawn into the exported bitmap; Finally restores it
				' even when export or opening fails.
				btn.Visibility = Visibility.Hidden
				' Expects the button in a Grid inside a ContentPresenter inside a StackPanel; any
				' other layout fails the casts and ends in the Catch.
				Dim parent1 As Controls.Grid = System.Windows.Media.VisualTreeHelper.GetParent(btn)
				Dim parent2 As Controls.ContentPresenter = System.Windows.Media.VisualTreeHelper.GetParent(parent1)
				Dim parent3 As Controls.StackPanel = System.Windows.Media.VisualTreeHelper.GetParent(parent2)
				Dim tempPath As String = Viewmodel.GetTmpLegendPath
				Global.System.Runtime.CompilerServices.FrameworkElementExtensions.ExportBitmapToFile(parent3, tempPath)
				Viewmodel.OpenRasterInMapInfo(tempPath)

			Catch ex As Exception
				Fehler.Message.Show(ex)

			Finally

				btn.Visibility = Visibility.Visible
			End Try

		End Sub
	End Class
End Namespace
