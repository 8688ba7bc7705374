Imports CynoDor.Project.Management.Client.Manager.ViewModel
Imports CynoDor.SharedUI.ViewModel

Namespace Manager.ViewModel
  ''' <summary>
  ''' View model for the dialog that picks one theme when the front map has several.
  ''' </summary>
  Public Class ThemeChooserVM
    Inherits ViewModelBase

#Region " ThematicLayerData"
    'Quasi Eigenschaft einer Klasse
    Private _thematicLayerData As IList(Of ThemeShadeVM) 'Member Variable

    'Member Variable über die Eigenschaften erreichbar sind 

    Public Property ThematicLayerData As IList(Of ThemeShadeVM)
      Get
        Return _thematicLayerData
      End Get
      Set(value As IList(Of ThemeShadeVM))
        _thematicLayerData = value

        RaisePropertyChanged(Function() ThematicLayerData)

        ' Preselects the first entry so confirming without a click still returns a theme; an empty
        ' list keeps the previous selection.
        If _thematicLayerData IsNot Nothing AndAlso _thematicLayerData.Count > 0 Then
          SelectedThematicLayer = _thematicLayerData(0)
        End If

      End Set
    End Property

    'Wenn sich ThematicLayerData geändert hat setzen / wenn sich ThematicLayer geändert hat muss Raisechanged aufgerufen werden
#End Region

#Region " Selected ThematicLayer"
    Private _selectedThematicLayer As ThemeShadeVM 'aus einer Liste auswählen 

    Public Property SelectedThematicLayer As ThemeShadeVM
      Get

        Return _selectedThematicLayer
      End Get
      Set(value As ThemeShadeVM)
        _selectedThematicLayer = value
        RaisePropertyChanged(Function() SelectedThematicLayer)
      End Set
    End Property


#End Region

  End Class
End Namespace
