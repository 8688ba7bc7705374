' Holds one metadata key/value pair as a bindable item. Both constructors go through the property
' setters, so each assignment, including the first ones, raises PropertyChanged with the
' property's name. No handler can be attached yet during construction, so those first
' notifications reach no listener.
Imports System.ComponentModel

Public Class DatabasePathMetaData
   Implements INotifyPropertyChanged

   Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

#Region "Fields"
   Private _Key As String
   Private _Value As String
#End Region

   Public Sub New(keyValuePair As KeyValuePair(Of String, String))
      Me.Key = keyValuePair.Key
      Me.Value = keyValuePair.Value
   End Sub

   Public Sub New(metaDataKeyName As String, metaDataValue As String)
      Me.Key = metaDataKeyName
      Me.Value = metaDataValue
   End Sub

#Region "Properties"
   Public Property Key As String
      Get
         Return Me._Key
      End Get
      Set(value As String)
         Me._Key = value
         ' Raised on every assignment, even when the new value equals the old one.
         RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Key"))
      End Set
   End Property

   Public Property Value As String
      Get
         Return Me._Value
      End Get
      Set(value As String)
         Me._Value = value
         RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Value"))
      End Set
   End Property

#End Region

End Class
