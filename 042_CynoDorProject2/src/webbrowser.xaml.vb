' Whenever the HtmlText dependency property changes, the control treats its value as a URI and
' points the browser element's Source at it.
Imports System.Windows
Imports System.Windows.Controls

Public Class WebBrowser
    Inherits UserControl

    Public Shared ReadOnly HtmlTextProperty As DependencyProperty = DependencyProperty.Register("HtmlText", GetType(String), GetType(WebBrowser))

    Public Property HtmlText As String
        Get
            Return DirectCast(GetValue(HtmlTextProperty), String)
        End Get
        Set(value As String)
            SetValue(HtmlTextProperty, value)
        End Set
    End Property

    Protected Overrides Sub OnPropertyChanged(e As DependencyPropertyChangedEventArgs)
        MyBase.OnPropertyChanged(e)

        ' Only HtmlText changes trigger navigation.
        If e.Property Is HtmlTextProperty Then
            DoBrowse()
        End If
    End Sub

    Private Sub DoBrowse()
        ' Null or empty text leaves the current page loaded. A malformed string makes the Uri
        ' constructor throw.
        If Not String.IsNullOrEmpty(HtmlText) Then
            browser.Source = New Uri(HtmlText, UriKind.RelativeOrAbsolute)
        End If
    End Sub
End Class
