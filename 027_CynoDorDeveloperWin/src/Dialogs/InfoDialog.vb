Imports CynoDor.Extensions
Imports CynoDor.Resources
Imports CynoDor.Shared.Tools
Imports CynoDor.Win.Dialogs

Namespace Win.Dialogs
Friend Class InfoDialog
  Inherits BaseDLG

  Friend Sub New()
    ' Dieser Aufruf ist für den Windows Form-Designer erforderlich.
    InitializeComponent()
    ' Initialisierungen nach dem InitializeComponent()-Aufruf hinzufügen.
    InitLabels(Nothing)
  End Sub

  ''' <summary>
  ''' A Gcf supplies the application name and the configuration rows, while the parameterless
  ''' constructor passes Nothing and so hides the list.
  ''' </summary>
  Friend Sub New(cfg As Gcf)
    ' Dieser Aufruf ist für den Windows Form-Designer erforderlich.
    InitializeComponent()
    ' Initialisierungen nach dem InitializeComponent()-Aufruf hinzufügen.
    InitLabels(cfg)
  End Sub

  Private Sub InitLabels(cfg As Gcf)
    Dim appName As String
    ' Info über

    If cfg IsNot Nothing Then
      appName = cfg.AppName
    Else
      ' With no configuration, the name comes from ApplicationInfoDev instead.
      appName = ApplicationInfoDev.GetInfo.AppName
    End If

    Text = "Info über " & appName
    ' Icon
    Using icoStream = Resource.GetResourceStream("CynoDor.ico"), ico As New Icon(icoStream)
      picIcon.Image = ico.ToBitmap()
    End Using
    ' Applikation
    lblApp.Text = "CynoDor ®   " & appName
    ' Version
    lblVersion.Text = "Version " & My.Application.Info.Version.Major & "." & My.Application.Info.Version.Minor & "." & My.Application.Info.Version.Build
    ' Copyright
    lblCopyright.Text = My.Application.Info.Copyright

    ' Konfigurationsdaten
    If cfg IsNot Nothing Then
      ' pfad
      Dim lvi As New ListViewItem(DLG_0245)
      Dim s = cfg.Path
      lvi.SubItems.Add(s)
      lsvGcf.Items.Add(lvi)
      ' Company
      lvi = New ListViewItem("Company")
      s = cfg.GetApplicationInfo().Company
      ' In VB, comparing with "" is also true for Nothing, so a missing company falls back to this
      ' application's own company too.
      If s = "" Then s = My.Application.Info.CompanyName
      lvi.SubItems.Add(s)
      lsvGcf.Items.Add(lvi)
      ' Copyright
      lvi = New ListViewItem("Copyright")
      s = cfg.GetApplicationInfo().CopyRight
      If s = "" Then s = My.Application.Info.Copyright
      lvi.SubItems.Add(s)
      lsvGcf.Items.Add(lvi)

      ' Version
      lvi = New ListViewItem("Version")
      lvi.SubItems.Add(CStr(cfg.GetApplicationInfo().Version))
      lsvGcf.Items.Add(lvi)
      ' PlugIn
      lvi = New ListViewItem("PlugIn")
      s = cfg.GetApplicationInfo().PlugIn
      If s = "" Then
        s = "kein PlugIn"
      Else
        ' The version is appended only for names that pass EndsWithIC with ".dll". Any other
        ' non-empty name is shown as it is.
        If s.EndsWithIC(".dll") Then
          For Each a As Reflection.Assembly In AppDomain.CurrentDomain.GetAssemblies
            ' For "Foo.DLL", p is 3 and f is "Foo", which is compared in lower case with each
            ' loaded assembly's simple name. The first match appends ", Version=" and its file
            ' version. With no match, the text stays "Foo.DLL".
            Dim p = s.LastIndexOf(".dll", StringComparison.CurrentCultureIgnoreCase)
            Dim f = s.Substring(0, p)
            If String.Compare(f.ToLower, a.GetName.Name.ToLower) = 0 Then
              s &= ", Version=" & a.GetFileVersion()
              Exit For
            End If
          Next
        End If
      End If
      lvi.SubItems.Add(s)
      lsvGcf.Items.Add(lvi)

    Else
      ' Without a configuration there are no rows, so the list is hidden rather than shown empty.
      lsvGcf.Visible = False
    End If

  End Sub

#Region "Links"

  Private Sub LinkCynoDor_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkCynoDor.LinkClicked
    Try
      LinkCynoDor.Links(LinkCynoDor.Links.IndexOf(e.Link)).Visited = True
      ' Process.Start runs on its own STA thread, and Join blocks until it returns. Errors inside
      ' LaunchURL are swallowed there, so this Catch only sees failures around the link or the
      ' thread.
      Dim thread As New Threading.Thread(AddressOf LaunchURL)
      thread.SetApartmentState(Threading.ApartmentState.STA)
      thread.Start()
      System.Windows.Forms.Application.DoEvents()
      thread.Join()
    Catch ex As Exception
      CynoDor.Win.Dialogs.MessageBox.Show(ex.Message, "Fehler", MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Try
  End Sub

  Private Sub LaunchURL()
    Try
      ' Any failure to open the page is ignored without a message.
      Process.Start("http://www.vendor.example")
    Catch ex As Exception

    End Try
  End Sub
#End Region

#Region "Assembly Attributes Accessors"

  Private Structure AssemblyAttributes
    Friend Name As String
    Friend Title As String
    Friend Description As String
    Friend Product As String
    Friend Version As String
    Friend Release As String
    Friend Company As String
    Friend Copyright As String
    Friend Trademark As String
  End Structure

  Private Function GetAssemblyAttributes() As AssemblyAttributes
    Dim aa As AssemblyAttributes

    Try
      Dim assembly As System.Reflection.Assembly = AssemblyInfo.GetEntryAssembly()
      Dim version() As String
      version = assembly.FullName.Split(CChar(","))
      aa.Name = version(0)
      Dim strVersion = version(1).Split(CChar("="))(1)
      aa.Version = strVersion.Split(CChar("."))(0) & "." & strVersion.Split(CChar("."))(1) & "." & strVersion.Split(CChar("."))(2)
      For Each attr As Object In assembly.GetCustomAttributes(False)
        Select Case attr.GetType.ToString
          Case "System.Reflection.AssemblyCompanyAttribute"
            Dim at As Reflection.AssemblyCompanyAttribute = CType(attr, Reflection.AssemblyCompanyAttribute)
            aa.Company = at.Company.ToString
          Case "System.Reflection.AssemblyCopyrightAttribute"
            Dim at As Reflection.AssemblyCopyrightAttribute = CType(attr, Reflection.AssemblyCopyrightAttribute)
            aa.Copyright = at.Copyright.ToString
          Case "System.Reflection.AssemblyDescriptionAttribute"
            Dim at As Reflection.AssemblyDescriptionAttribute = CType(attr, Reflection.AssemblyDescriptionAttribute)
            aa.Description = at.Description.ToString
          Case "System.Reflection.AssemblyProductAttribute"
            Dim at As Reflection.AssemblyProductAttribute = CType(attr, Reflection.AssemblyProductAttribute)
            aa.Product = at.Product.ToString
          Case "System.Reflection.AssemblyTrademarkAttribute"
            Dim at As Reflection.AssemblyTrademarkAttribute = CType(attr, Reflection.AssemblyTrademarkAttribute)
            aa.Trademark = at.Trademark.ToString
          Case "System.Reflection.AssemblyTitleAttribute"
            Dim at As Reflection.AssemblyTitleAttribute = CType(attr, Reflection.AssemblyTitleAttribute)
            aa.Title = at.Title.ToString
        End Select
      Next
    Catch ex As Exception
      ' On any exception Name is cleared, and fields already filled keep their values.
      aa.Name = ""
    End Try

    Return aa
  End Function

#End Region

#Region "Button Ereignishandler"
  Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
    Try
      ' Closing also ends a ShowDialog call on this form.
      Close()
    Catch ex As Exception

    End Try
  End Sub
#End Region

End Class
End Namespace
