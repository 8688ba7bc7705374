' Holds one line of a status display: a key, a description text, an optional exception and the
' path of an image. Icon is a convenience setter that turns an enum value into an image path under
' ..\Images and passes it to ImageSource. The ImageSource setter then derives AnimateImage from
' whether the path ends with loading.png. Key, Description, ImageSource, AnimateImage and
' ErrorTabSelected-style changes notify bindings through the base class, while Exception is stored
' without notification.
Imports System.ComponentModel
Imports System.Xml.Serialization
Imports System.IO

Namespace ViewModel
Public Class StatusItem
    Inherits ViewModel.ViewModelBase

#Region "Content Area"
    Public Sub New()

    End Sub

    Public Enum IconEnum
        Accept
        [Error]
        Waiting
    End Enum
#End Region

#Region "Properties"
    Public Property Key() As String
        Get
            Return mKey
        End Get
        Set(value As String)
            mKey = value
            RaisePropertyChanged("Key")
        End Set
    End Property
    Private mKey As String

    Public Property Description() As String
        Get
            Return mDescription
        End Get
        Set(value As String)
            mDescription = value
            RaisePropertyChanged("Description")
        End Set
    End Property
    Private mDescription As String

    ''' <summary>
    ''' When read before any value has been assigned, the getter falls back to ..\Images\loading.png
    ''' and switches AnimateImage on, so an item created without an Icon shows the animated loading
    ''' image as soon as a binding first reads it.
    ''' </summary>
    Public Property ImageSource() As String
        Get
            If mImageSource Is Nothing Then
                mImageSource = Path.Combine(ImageDirectory, "loading.png")
                AnimateImage = True
            End If
            Return mImageSource
        End Get
        Set(value As String)
            mImageSource = value
            ' AnimateImage follows the path: ..\Images\error.png gives False and
            ' ..\Images\loading.png gives True; assigning Nothing throws here because EndsWith is
            ' called on it.
            AnimateImage = mImageSource.EndsWith("loading.png")
            RaisePropertyChanged("ImageSource")
        End Set
    End Property
    Private mImageSource As String

    Public Property AnimateImage() As Boolean
        Get
            Return mAnimateImage
        End Get
        Set(value As Boolean)
            mAnimateImage = value
            RaisePropertyChanged("AnimateImage")
        End Set
    End Property
    Private mAnimateImage As Boolean

    Private ReadOnly Property ImageDirectory() As String
        Get
            If mImageDirectory Is Nothing Then
                mImageDirectory = "..\Images"
            End If
            Return mImageDirectory
        End Get
    End Property
    Private mImageDirectory As String

    Public Property Icon() As IconEnum
        Get
            Return mIcon
        End Get
        Set(value As IconEnum)
            mIcon = value
            ' Waiting and any undefined enum value both map to loading.png, which turns animation
            ' back on through the ImageSource setter.
            Select Case value
                Case IconEnum.Accept
                    ImageSource = Path.Combine(ImageDirectory, "accept.png")
                Case IconEnum.Error
                    ImageSource = Path.Combine(ImageDirectory, "error.png")
                Case IconEnum.Waiting
                    ImageSource = Path.Combine(ImageDirectory, "loading.png")
                Case Else
                    ImageSource = Path.Combine(ImageDirectory, "loading.png")
            End Select
        End Set
    End Property
    Private mIcon As IconEnum

    Public Property [Exception]() As System.Exception
        Get
            Return _Exception
        End Get
        Set(value As System.Exception)
            _Exception = value
        End Set
    End Property
    Private _Exception As System.Exception
#End Region

End Class
End Namespace
