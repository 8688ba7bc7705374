''' <summary>
''' Exposes the customer's name, ID, e-mail and phone number as properties backed by metadata
''' entries in the project management data store. Each getter loads its entry on first read and
''' caches it in a private field. Each setter updates the field, writes the entry back and saves at
''' once. Every store access takes a fresh store from ApplicationInfo and disposes it at the end of
''' its Using block, so no store is held between calls.
''' </summary>
Public Class Customer

    Private _name As String
    Public Property Name As String
        Get
            ' Nothing marks the field as not yet loaded; if the store returns Nothing, every later
            ' read queries it again.
            If _name Is Nothing Then
                Using store As ProjektManagementDataStoreBL = ApplicationInfo.GetInfo.ProjektManagementDataStoreBL
                    _name = store.GetCynoDorMetaData(CynoDor.Project.ManagementData.CynoDorMetaDataKey.Customer)
                End Using
            End If
            Return _name
        End Get
        Set(value As String)
            ' VB string comparison treats Nothing and "" as equal, so switching from "" to Nothing
            ' never saves. The check is against the cached field, so a set before any read always
            ' writes.
            If _name Is Nothing OrElse _name <> value Then
                ' The cache is updated before the save, so if SetCynoDorMetaData or SaveChanges
                ' throws, later reads return the new value even though it was not stored.
                _name = value
                Using store As ProjektManagementDataStoreBL = ApplicationInfo.GetInfo.ProjektManagementDataStoreBL
                    store.SetCynoDorMetaData(CynoDor.Project.ManagementData.CynoDorMetaDataKey.Customer, value, False)
                    ' Saving inside each setter makes every changed property its own save;
                    ' changing all four properties costs four saves.
                    store.SaveChanges()
                End Using
            End If
        End Set
    End Property

    Private _cuID As String
    Public Property ID As String
        Get
            ' Lazy load as in Name: the customer ID is read once and cached unless the store
            ' returns Nothing.
            If _cuID Is Nothing Then
                Using store As ProjektManagementDataStoreBL = ApplicationInfo.GetInfo.ProjektManagementDataStoreBL
                    _cuID = store.GetCynoDorMetaData(CynoDor.Project.ManagementData.CynoDorMetaDataKey.CustomerID)
                End Using
            End If
            Return _cuID
        End Get
        Set(value As String)
            ' Same comparison rule as Name.
            If _cuID Is Nothing OrElse _cuID <> value Then
                _cuID = value
                Using store As ProjektManagementDataStoreBL = ApplicationInfo.GetInfo.ProjektManagementDataStoreBL
                    store.SetCynoDorMetaData(CynoDor.Project.ManagementData.CynoDorMetaDataKey.CustomerID, value, False)
                    store.SaveChanges()
                End Using
            End If
        End Set
    End Property

    Private _eMail As String
    Public Property EMail As String
        Get
            If _eMail Is Nothing Then
                Using store As ProjektManagementDataStoreBL = ApplicationInfo.GetInfo.ProjektManagementDataStoreBL
                    _eMail = store.GetCynoDorMetaData(CynoDor.Project.ManagementData.CynoDorMetaDataKey.CustomerEmail)
                End Using
            End If
            Return _eMail
        End Get
        Set(value As String)
            ' Write-through as in Name, stored under the CustomerEmail key.
            If _eMail Is Nothing OrElse _eMail <> value Then
                _eMail = value
                Using store As ProjektManagementDataStoreBL = ApplicationInfo.GetInfo.ProjektManagementDataStoreBL
                    store.SetCynoDorMetaData(CynoDor.Project.ManagementData.CynoDorMetaDataKey.CustomerEmail, value, False)
                    store.SaveChanges()
                End Using
            End If
        End Set
    End Property

    Private _telefon As String
    Public Property Telefon As String
        Get
            If _telefon Is Nothing Then
                Using store As ProjektManagementDataStoreBL = ApplicationInfo.GetInfo.ProjektManagementDataStoreBL
                    _telefon = store.GetCynoDorMetaData(CynoDor.Project.ManagementData.CynoDorMetaDataKey.CustomerTelefon)
                End Using
            End If
            Return _telefon
        End Get
        Set(value As String)
            ' Write-through as in Name, stored under the CustomerTelefon key.
            If _telefon Is Nothing OrElse _telefon <> value Then
                _telefon = value
                Using store As ProjektManagementDataStoreBL = ApplicationInfo.GetInfo.ProjektManagementDataStoreBL
                    store.SetCynoDorMetaData(CynoDor.Project.ManagementData.CynoDorMetaDataKey.CustomerTelefon, value, False)
                    store.SaveChanges()
                End Using
            End If
        End Set
    End Property

End Class
