using CynoDor.Project.Contracts.Attributes;

namespace CynoDor.Project.Contracts.Enums
{
    /// <summary>
    ///     CynoDor-Metadatenkey
    /// </summary>
    [MetaDataEnum(nameof(CynoDorMetaData), MetaDataTable.CynoDor)]
    public enum CynoDorMetaDataKey
    {
        /// <summary>
        ///     Sollen effektive Rendering Modi genutzt werden.
        /// </summary>
        UseEnhancedRendering,

        /// <summary>
        ///     CynoDor-Project Meldung für alle Benutzer
        /// </summary>
        ProjectAllUsersMessage,

        /// <summary>
        ///     CynoDor-City Meldung für alle Benutzer
        /// </summary>
        CityAllUsersMessage,

        /// <summary>
        /// These members carry no MetaData attribute, so they have no label, type or default set
        /// here.
        /// </summary>
        ProxyHost,

        ProxyPort,

        ProxyBypassProxyOnLocal,

        /// <summary>
        /// A credential value is stored under this key, so it should not be written to logs.
        /// </summary>
        ProxyPassword,

        ProxyUser,

        ProxyUserPasswordAuthentication,

        /// <summary>
        /// CustomerName, CustomerId, CustomerEMail and CustomerTelefon are plain keys with no
        /// metadata attribute.
        /// </summary>
        CustomerName,

        CustomerId,

        CustomerEMail,

        CustomerTelefon,

        /// <summary>
        /// SuperAdmin and IsLocked carry no attribute and no declared default.
        /// </summary>
        SuperAdmin,

        IsLocked,

        /// <summary>
        ///     Message
        /// </summary>
        LockMessage,

        /// <summary>
        ///     Gibt an, ob InfoUsers Fulllicence haben sollen.
        /// </summary>
        LockFullLicensesForInfoUsers,

        /// <summary>
        ///     Pfad zum Oberflächenlogo.
        /// </summary>
        LogoPath,

        /// <summary>
        ///     Versionsbezeichnung im Title.
        /// </summary>
        AppAlias,

        /// <summary>
        ///     CynoDor-City Meldung zeigen
        /// </summary>
        ShowCityMessage,

        /// <summary>
        ///     CynoDor-Project Meldung zeigen
        /// </summary>
        ShowProjectMessage,

        /// <summary>
        ///     Sollen Suchfelder innerhalb der Datenbank gesucht werden (auch wenn der Sql-Filter leer ist).
        /// </summary>
        UseDbSearch,

        /// <summary>
        ///     Soll im Auschnittsmanagement der Authentischenauschnitt referenziert werden.
        /// </summary>
        UseAuthSelection,

        /// <summary>
        ///     Teamviewer-Shortcut, wenn nicht im Standardprogrammordner installiert.
        /// </summary>
        TeamviewerPath,

        /// <summary>
        /// Server-Einstellungen
        /// </summary>
        EMailServer,

        /// <summary>
        /// TLS benutzen (bei Gmail erforderlich).
        /// </summary>
        EMailUseSsl,

        /// <summary>
        /// Benutzername des Senders.
        /// </summary>
        EMailUser,

        /// <summary>
        /// Passwort des Senders.
        /// </summary>
        EMailPassword,

        /// <summary>
        /// E-Mail-Adresse des Senders (ist auch das Ziel).
        /// </summary>
        EMailFrom,

        /// <summary>
        /// Prüfen, ob auf Server-Programme aktuell sind.
        /// </summary>
        UpdateCheck,
        /// <summary>
        /// Has no attribute or comment, so its value type is not declared here.
        /// </summary>
        UserInterface,

        /// <summary>
        /// Namensgültigkeit testen (nur bei WindowsUser-Login-Namen)= False
        /// </summary>
        UseGroupNameValidity,
    }
}
