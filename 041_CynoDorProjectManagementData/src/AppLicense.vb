' Holds one application license and converts it to and from an encrypted XML string. The
' DecryptedCode getter packs the name, server, catalog, code, the four counters, the validity text
' and the license type into a License element and encrypts it. Its setter decrypts such a string
' and restores all of those values except Code into the properties. ValidTo is kept as text in
' ValidToString, and the two ...Current properties derive remaining counts from the stored pairs.
Imports System.Xml.Linq
Imports CynoDor.Shared.Tools


Public Class AppLicense

  Public Property LicenseID As Guid
  Public Property AppName As String
  Public Property ServerName As String
  Public Property Catalog As String
  Public Property Code As String
  Public Property CountFull As Integer
  Public Property CountFull2 As Integer
  Public Property CountInfo As Integer
  Public Property CountInfo2 As Integer
  Public Property ValidToString As String
  ''' <summary>
  ''' New instances are Local unless a constructor or the DecryptedCode setter chooses otherwise.
  ''' </summary>
  Public Property LicenseType As LicenseTypeEnum = LicenseTypeEnum.Local
  Public Sub New()
  End Sub

  Public Sub New(licenseID As Guid,
                 appName As String,
                 serverName As String,
                 catalog As String,
                 code As String,
                 countFull As Integer,
                 countInfo As Integer,
                 validTo As DateTime?)
    Me.New(licenseID, appName, serverName, catalog, code, countFull, countInfo, validTo, LicenseTypeEnum.Local)
  End Sub
  Public Sub New(licenseID As Guid,
                 appName As String,
                 serverName As String,
                 catalog As String,
                 code As String,
                 countFull As Integer,
                 countInfo As Integer,
                 validTo As DateTime?,
                 licenseType As LicenseTypeEnum)
    ' CountFull2 and CountInfo2 are not parameters, so they stay 0 here and both ...Current values
    ' equal the given counts.
    Me.LicenseID = licenseID
    Me.AppName = appName
    Me.ServerName = serverName
    Me.Catalog = catalog
    Me.Code = code
    Me.CountFull = countFull
    Me.CountInfo = countInfo
    ' Goes through the ValidTo setter, so a Nothing validTo leaves ValidToString empty.
    Me.ValidTo = validTo
    Me.LicenseType = licenseType
  End Sub

  Public Property ValidTo As DateTime?
    Get
      If (Not String.IsNullOrEmpty(ValidToString)) Then
        ' Parses with the current culture, as the setter's ToString formats, so text written under
        ' another culture may not parse and then throws.
        Return DateTime.Parse(ValidToString)
      End If
      Return Nothing
    End Get
    Set(value As DateTime?)
      ' Assigning Nothing does not clear an existing ValidToString.
      If value.HasValue Then
        ValidToString = value.ToString()
      End If
    End Set
  End Property

  Public ReadOnly Property CountFullCurrent As Integer
    Get
      ' Example: CountFull 10 and CountFull2 3 give 7.
      Return CountFull - CountFull2
    End Get
  End Property

  Public ReadOnly Property CountInfoCurrent As Integer
    Get
      Return CountInfo - CountInfo2
    End Get
  End Property

  ''' <summary>
  ''' The getter and setter use the same key, so text produced by the getter can be read back by the
  ''' setter.
  ''' </summary>
  Private Const EncrpytionKey = "<ENCRYPTION_KEY>"
  Private _decryptedCode As String
  Public Property DecryptedCode As String
    Get
      ' The encrypted text is built once and cached; later property changes are not reflected
      ' until the setter replaces the cache.
      If _decryptedCode Is Nothing Then
        'Application Name
        'Server Name
        'Data base catalog
        'valid to (special date) if no expires then Empty
        Dim xRoot = New XElement("License", _
                      New XElement("AppName", AppName),
                      New XElement("ServerName", ServerName),
                      New XElement("Catalog", Catalog),
                      New XElement("Code", Code),
                      New XElement("CountFull", CountFull),
                      New XElement("CountFull2", CountFull2),
                      New XElement("CountInfo", CountInfo),
                      New XElement("CountInfo2", CountInfo2),
                      New XElement("ValidTo", ValidToString),
                      New XElement("LicenseType", LicenseType))
        _decryptedCode = Security.Encrypt(xRoot.ToString, EncrpytionKey)
      End If
      Return _decryptedCode

    End Get
    Set(ByVal value As String)
      ' The incoming text becomes the cache as is; an empty or Nothing value is stored without
      ' touching any other property.
      _decryptedCode = value
      If Not String.IsNullOrEmpty(value) Then
        Dim clearText As String = Security.Decrypt(value, EncrpytionKey)

        Dim xlic = XElement.Parse(clearText)
        AppName = xlic.Descendants(XName.Get("AppName")).Value
        ServerName = xlic.Descendants(XName.Get("ServerName")).Value
        Catalog = xlic.Descendants(XName.Get("Catalog")).Value
        ' A missing or non-numeric count element makes Int32.Parse throw, with the earlier
        ' properties already overwritten.
        CountFull = Int32.Parse(xlic.Descendants(XName.Get("CountFull")).Value)
        CountFull2 = Int32.Parse(xlic.Descendants(XName.Get("CountFull2")).Value)
        CountInfo = Int32.Parse(xlic.Descendants(XName.Get("CountInfo")).Value)
        CountInfo2 = Int32.Parse(xlic.Descendants(XName.Get("CountInfo2")).Value)
        ValidToString = xlic.Descendants(XName.Get("ValidTo")).Value
        Dim licenseTypeStr = xlic.Descendants(XName.Get("LicenseType")).Value
        ' An empty LicenseType keeps the current value; "1" or the name Borrowed selects Borrowed,
        ' and any other text selects Local.
        If Not String.IsNullOrEmpty(licenseTypeStr) Then
          Select Case licenseTypeStr
            Case "1", LicenseTypeEnum.Borrowed.ToString()
              LicenseType = LicenseTypeEnum.Borrowed
            Case Else
              LicenseType = LicenseTypeEnum.Local
          End Select

        End If
      End If
    End Set
  End Property


  Public Enum LicenseTypeEnum
    Local
    Borrowed
  End Enum
End Class
