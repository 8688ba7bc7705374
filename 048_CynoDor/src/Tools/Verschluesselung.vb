Imports System.Text
Imports System.Security.Cryptography
Imports System.IO

Namespace CynoDor.Tools

    ''' <summary>
    ''' Klasse zur Verschlüsselung von Strings mit dem DES bzw. MD5-Verfahren.
    ''' </summary>
    Public Class Verschluesselung

        ''' <summary>
        ''' Datenbank-Passwort für "DBMS_PWD" des entsprechenden Users (Standard-Wert)
        ''' </summary>
        Private Const DBMS_PWD_KEY As String = "CHANGEME"

#Region " Public Functions "

        ''' <summary>
        ''' Entschlüsselung der Datenbankpasswörter. Verwendet den DBMS-Key.
        ''' </summary>
        ''' <param name="stringToDecrypt">Der zu entschlüsselnde String.</param>
        ''' <returns>Den entschlüsselten String oder eine leere Zeichenkette im Fehlerfall.</returns>
        Public Shared Function EntschluesselDBMS(ByVal stringToDecrypt As String) As String
            Return Entschluessel(stringToDecrypt, DBMS_PWD_KEY)
        End Function

        ''' <summary>
        ''' Ent- bzw. Verschlüsselt den String mit dem angegebenen Schlüssel. Der Schlüssel muss 8 Zeichen lang sein.
        ''' </summary>
        ''' <param name="stringToDecrypt">Der zu entschlüsselnde String.</param>
        ''' <param name="sEncryptionKey">Der zu verwendende Schlüssel.</param>
        ''' <returns>Den entschlüsselten String oder eine leere Zeichenkette im Fehlerfall.</returns>
        ''' <remarks>http://seclib.codeplex.com/</remarks>
        Public Shared Function Entschluessel(ByVal stringToDecrypt As String, ByVal sEncryptionKey As String) As String
            If String.IsNullOrEmpty(stringToDecrypt) Then
                Return String.Empty
            End If
            Dim key() As Byte = {}
            Dim IV() As Byte = {0, 0, 0, 0, 0, 0, 0, 0} ' This "salt" needs to be equivalent between VB and PHP (same byte values)'
            Dim inputByteArray() As Byte
            inputByteArray = New Byte(stringToDecrypt.Length) {}
            Try
                'EncryptionKey muss 8 Buchstaben haben!
                If sEncryptionKey.Length > 8 Then
                    sEncryptionKey = sEncryptionKey.Substring(0, 8)
                Else
                    sEncryptionKey = sEncryptionKey.PadRight(8)
                End If
                key = System.Text.Encoding.UTF8.GetBytes(sEncryptionKey)
                Dim oDESCSP As New System.Security.Cryptography.DESCryptoServiceProvider()
                inputByteArray = Convert.FromBase64String(stringToDecrypt)
                Dim oMemStream As New System.IO.MemoryStream()
                Dim oCryptoStream As New System.Security.Cryptography.CryptoStream(oMemStream, oDESCSP.CreateDecryptor(key, IV), System.Security.Cryptography.CryptoStreamMode.Write)
                oCryptoStream.Write(inputByteArray, 0, inputByteArray.Length)
                oCryptoStream.FlushFinalBlock()

                Return System.Text.Encoding.UTF8.GetString(oMemStream.ToArray())

            Catch ex As System.Exception
                Return String.Empty
            End Try
        End Function

        ''' <summary>
        ''' Ent- bzw. Verschlüsselt den String mit dem DBMS-Key.
        ''' </summary>
        ''' <param name="stringToEncrypt">Der zu verschlüsselnde String.</param>
        ''' <returns>Den verschlüsselten String oder eine leere Zeichenkette im Fehlerfall.</returns>
        Public Shared Function VerschluesselDBMS(ByVal stringToEncrypt As String) As String
            Return Verschluessel(stringToEncrypt, DBMS_PWD_KEY)
        End Function

        ''' <summary>
        ''' Ent- bzw. Verschlüsselt den String mit dem angegebenen Schlüssel. Der Schlüssel muss 8 Zeichen lang sein.
        ''' </summary>
        ''' <param name="stringToEncrypt">Der zu verschlüsselnde String.</param>
        ''' <param name="sEncryptionKey">Der zu verwendende Schlüssel.</param>
        ''' <returns>Den verschlüsselten String oder eine leere Zeichenkette im Fehlerfall.</returns>
        ''' <remarks>http://seclib.codeplex.com/</remarks>
        Public Shared Function Verschluessel(ByVal stringToEncrypt As String, ByVal sEncryptionKey As String) As String
            Dim key() As Byte = {}
            Dim IV() As Byte = {0, 0, 0, 0, 0, 0, 0, 0} ' This "salt" needs to be equivalent between VB and PHP (same byte values)'
            Dim inputByteArray() As Byte
            inputByteArray = New Byte(stringToEncrypt.Length) {}
            Try
                'EncryptionKey muss 8 Buchstaben haben!
                If sEncryptionKey.Length > 8 Then
                    sEncryptionKey = sEncryptionKey.Substring(0, 8)
                Else
                    sEncryptionKey = sEncryptionKey.PadRight(8)
                End If
                key = System.Text.Encoding.UTF8.GetBytes(sEncryptionKey)
                Dim oDESCSP As New System.Security.Cryptography.DESCryptoServiceProvider()
                inputByteArray = Encoding.UTF8.GetBytes(stringToEncrypt)
                Dim oMemStream As System.IO.MemoryStream = New System.IO.MemoryStream()
                Dim oCryptoStream As System.Security.Cryptography.CryptoStream = New System.Security.Cryptography.CryptoStream(oMemStream, oDESCSP.CreateEncryptor(key, IV), System.Security.Cryptography.CryptoStreamMode.Write)
                oCryptoStream.Write(inputByteArray, 0, inputByteArray.Length)
                oCryptoStream.FlushFinalBlock()

                Return Convert.ToBase64String(oMemStream.ToArray())
            Catch ex As System.Exception
                Return String.Empty
            End Try
        End Function

#Region " MD5 "

        ''' <summary>
        ''' Generiert aus der Übergabe einen MD5-Hashwert
        ''' </summary>
        ''' <param name="strString">String der verschlüsselt werden soll</param>
        ''' <remarks>http://www.activevb.de/glossar/tipps/tipp0026.html;
        ''' http://msdn.microsoft.com/en-us/library/s02tk69a.aspx</remarks>
        Public Shared Function MD5StringHash(ByVal strString As String) As String
            Dim md5Hash As MD5CryptoServiceProvider = _
                New MD5CryptoServiceProvider()
            Dim strReturn As String = ""
            Dim strHex As String = ""
            Dim bytHash() As Byte
            Dim bytValue() As Byte
            Dim i As Integer
            bytValue = Encoding.UTF8.GetBytes(strString)
            bytHash = md5Hash.ComputeHash(bytValue)
            For i = 0 To bytHash.Length - 1
                strHex = Hex(bytHash(i))
                If Len(strHex) = 1 Then
                    strHex = "0" & strHex
                End If
                strReturn = strReturn & strHex
            Next i
            Return strReturn
        End Function

#End Region

#End Region

    End Class

End Namespace
