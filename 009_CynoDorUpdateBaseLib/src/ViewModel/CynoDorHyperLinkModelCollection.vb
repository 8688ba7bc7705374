' Bindable link entries, each with a display name and an address, built from a file Uri or a
' service hyperlink and collected in an observable list.
Imports System.Collections.ObjectModel
Imports System.IO
Imports CynoDor.SharedUI.ViewModel
Imports CynoDor.UpdateBaseLib.UpdateService

Namespace ViewModel
Public Class CynoDorHyperLinkModel
  Inherits SharedUI.ViewModel.ViewModelBase


#Region "Constructor"

  ''' <summary>
  ''' Throws if newUrl is Nothing, because AbsoluteUri is read without a check.
  ''' </summary>
  Public Sub New(ByVal newUrl As System.Uri)
    ' Update- oder Patchdatei

    Url = newUrl.AbsoluteUri
    Name = Path.GetFileName(Url)

  End Sub

  Public Sub New(ByVal link As CynoDorHyperlink)
    ' ein Hyperlink aus einem IUpdateServiceCallback-Aufruf

    Url = link._Url
    Name = link._Name

  End Sub

#End Region

#Region "Properties: Public"

  Private _name As String
  ' Anzeigename des Links
  Public Property Name() As String
    Get
      Return _name
    End Get

    Set(ByVal value As String)
      ' Compares string instances, not text, so an equal string from a different instance still
      ' raises PropertyChanged.
      If Not Object.ReferenceEquals(_name, value) Then
        _name = value
        RaisePropertyChanged("Name")
      End If

    End Set
  End Property

  Private _url As String
  ' .NET-URI
  Public Property Url() As String
    Get
      Return _url
    End Get

    Set(ByVal value As String)
      If Not Object.ReferenceEquals(_url, value) Then
        _url = value
        RaisePropertyChanged("Url")
      End If

    End Set
  End Property

#End Region

End Class

#Region "CynoDorHyperLinkModelCollection"

''' <summary>
''' Adds nothing to ObservableCollection; it only gives the element type a name that bindings can
''' use.
''' </summary>
Public Class CynoDorHyperLinkModelCollection
  Inherits ObservableCollection(Of CynoDorHyperLinkModel)


#Region "Constructor"

  Public Sub New()
    MyBase.New()
  End Sub

#End Region

End Class
#End Region

End Namespace
