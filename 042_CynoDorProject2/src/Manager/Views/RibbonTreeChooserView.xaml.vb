' Code-behind for the ribbon tree chooser dialog. On construction it saves the current ribbons to
' a temporary file and loads them back into the tree control. Each tree selection copies the
' node's name and XML type into the view model, and OK closes the dialog with a True result.
Imports System.Windows
Imports CynoDor.Project.Management.Shared
Imports CynoDor.Project2.Manager.ViewModels
Imports CynoDor.RibbonDesigner
Imports CynoDor.RibbonDesigner.ViewModel.ControlModels
Imports CynoDor.RibbonSDK
Imports CynoDor.Gis.MapInfo64
Imports System.IO

Namespace Manager.Views


    Public Class RibbonTreeChooserView
        Private _ViewModel As RibbonTreeChooserViewModel

        ''' <summary>
        ''' Taken from DataContext on first use and then cached, so the DataContext must already be
        ''' set when the first tree event arrives.
        ''' </summary>
        Private ReadOnly Property ViewModel As RibbonTreeChooserViewModel
            Get
                If (_ViewModel.IsNull()) Then
                    _ViewModel = DirectCast(DataContext, RibbonTreeChooserViewModel)
                End If

                Return _ViewModel

            End Get
        End Property

        Private Sub CntTree_OnTreeItemChanged(sender As Object, e As EventArgs)

            Dim ui = DirectCast(DirectCast(sender, MiRibbonTree).SelectedNodeItem.DataContext, MiUiBaseVI)

            ViewModel.Name = ui.Name
            ViewModel.Type = ui.Xml.GetType()
            ' ControlType changes only for Control nodes. A value left over from an earlier
            ' selection does no harm, because OkEnable checks Type first.
            If ViewModel.Type Is GetType(Serializer.Control) Then
                ViewModel.ControlType = DirectCast(ui.Xml, Serializer.Control).Type
            End If

        End Sub



        Public Sub New()

            ' Dieser Aufruf ist für den Designer erforderlich.
            InitializeComponent()
            Init()
        End Sub

        Private Sub Init()
            Dim addin = New Addin()

            Dim tempfile = Path.Combine(Globals.AppInfo.TempPath, "dummy.Resources.xml")

            addin.SaveCurrentRibbons(tempfile)

            Dim fileMan = cntTree.ViewModel.FileManager

            Dim ns = fileMan.GetNamespaceFor(tempfile)

            Dim newui = fileMan.OpenAndMergeMiUi(tempfile, ns, "", "")

            cntTree.ViewModel.UiVI = New MiUiVI(newui, Me)


        End Sub

        Private Sub ButtonOK_OnClick(sender As Object, e As RoutedEventArgs)

            DialogResult = True
            Close()

        End Sub
    End Class
End Namespace
