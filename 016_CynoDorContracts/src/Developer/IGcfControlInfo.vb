' Describes one dialog control: its Zeile, Spalte, Breite and Hoehe layout values, its two
' captions, the DbSpalte it binds to, and its type, style and format, plus a keyed set of further
' settings. ItemNameEnum names those extra settings, GetFunktionItemValue reads one as a string
' and SetFunktionItemValue writes one. IKarteiBl addresses controls by ctlId (Long), trigger
' (Integer) and dbSpalte (String), which are the same types as Id, Trigger and DbSpalte here.
Option Explicit On
Option Strict On

Namespace Developer
    <CLSCompliant(True)>
    Public Interface IGcfControlInfo

#Region "Structures"
        ''' <summary>
        ''' Keys for the settings read and written through GetFunktionItemValue and
        ''' SetFunktionItemValue. The underlying type is Byte, so every value must lie in 0 to 255,
        ''' and 170 is the highest in use. Values are assigned by hand and don't follow declaration
        ''' order: Border = 12 comes after PictureIndex = 13, and FktCondition = 34 sits among 24 to
        ''' 26. VB accepts two names with the same value without error, so a new entry must take a
        ''' free number, such as 20, 22, 45 to 96 or 171 to 255.
        ''' </summary>
        Enum ItemNameEnum As Byte
            HideNew = 0
            HideDelete = 1
            LinkId = 2
            DialogId = 3
            ListId = 4
            Table = 5
            Value = 6
            Typ = 7
            Width = 8
            Path = 9
            PictureControl = 10
            PictureColumn = 11
            PictureIndex = 13
            Border = 12
            Dock = 14
            DialogBoxId = 15
            ShowCancel = 16
            ExpandLevel = 17
            AlwaysNew = 18
            OnlyRead = 19
            Order = 21
            KeyCol = 23
            Fkt = 24
            FktTab = 25
            FktCondition = 34
            DefaultValue = 26
            AutoApply = 27
            CancelCriteria = 28
            Values = 29
            CancelCol = 30
            TypCol = 31
            Columns = 32
            File = 33
            OrderBy = 35
            DropTableId = 36
            DoubleClickAction = 37
            Filter = 38
            NegativeStyle = 39
            RadioGroup = 40
            [Default] = 41
            SelectOnRowChange = 42
            RefreshParent = 43
            Fields = 44
            CmdTarget = 97
            Command = 98
            SpecialAction = 99
            SpecialLink = 100
            ' Funktion entries 041 GcfControlInfo reads: the link filter and the column headers
            ConnFilter = 101
            Ue = 102
            ' Funktion entries 040 GroupInitBL reads: the attribute list's function name and link
            ItemFunctionName = 103
            ItemName = 104
            ' Names the record card (025, the newer Developer generation) uses (Funktion entries, read by name)
            Autoadd = 105
            Bedingung = 106
            Bedingung_Spalte = 107
            CancelValue = 108
            Choose_Edit_Dropdown = 109
            CommandButtonExecuteMethod = 110
            CommandButtonModifiedTables = 111
            CommandButtonOwnTable = 112
            ContentTable = 113
            ControlId = 114
            ControlWidth = 115
            DefaultPath = 116
            DefaultWert = 117
            Dialog = 118
            DialogNr = 119
            DismissChanges = 120
            Docu_Pfad = 121
            ExtraListField = 122
            FieldID = 123
            Funktion = 124
            Funktion2 = 125
            FunktionArgument = 126
            GroupId = 127
            InnerDialogId = 128
            InputMask = 129
            Itm_10 = 130
            Itm_11 = 131
            Itm_15 = 132
            Itm_3 = 133
            Itm_33 = 134
            KP_READONLY = 135
            KennungMemo = 136
            KeySpalte = 137
            Link = 138
            ListField = 139
            ListFields = 140
            ListTable = 141
            MUL = 142
            MultiText = 143
            NEGATIVE_STYLE = 144
            PFAD = 145
            PICKERTABELLE = 146
            [ReadOnly] = 147
            SaveData = 148
            Select_Nachfolgetabelle = 149
            SortCriteria = 150
            Spaltenname = 151
            SpecialButtonExecuteMethod = 152
            SpecialButtonPicIndex = 153
            SpecialLinks = 154
            StandardValue = 155
            SubSpaltenAbstand = 156
            Tabelle2 = 157
            Tabelle_bearbeiten = 158
            Tag = 159
            TreeBoxBaseTable = 160
            TreeBoxColumn = 161
            Verknüpfungsnummer = 162
            WidthColumns = 163
            cItemLinkGcfID = 164
            laenge = 165
            linktable = 166
            vdlClick = 167
            xExternDockSelInMap = 168
            ControlDock = 169
            ' name the Kanal plug-in (019) reads
            GroovyMacro = 170
        End Enum
#End Region

#Region "Properties"
        Property Id() As Long

        ''' <summary>
        ''' Long here, but IKarteiBl.SetControlReadOnlyByDialogId takes an Integer, so passing this
        ''' value needs a narrowing conversion, which throws OverflowException above
        ''' Integer.MaxValue.
        ''' </summary>
        Property DialogId() As Long

        Property ParentControlId() As Long

        ''' <summary>
        ''' Zeile, Spalte and the Breite and Hoehe values are Byte, so each is limited to 0 to 255,
        ''' while Sortierung and Trigger are Integer.
        ''' </summary>
        Property Zeile() As Byte

        Property Spalte() As Byte

        Property Text1() As String

        Property Breite1() As Byte

        Property Oben1() As Boolean

        Property DbSpalte() As String

        Property Hoehe() As Byte

        Property Breite() As Byte

        Property Text2() As String

        Property Breite2() As Byte

        Property Typ() As String

        Property Zugriff() As Boolean

        Property Style() As String

        Property Format() As String

        Property Sortierung() As Integer

        Property Trigger() As Integer
#End Region

#Region "Methoden"
        ''' <summary>
        ''' Returns the setting for itemName as a string whatever it means, so callers must convert
        ''' numbers and flags themselves.
        ''' </summary>
        Function GetFunktionItemValue(ByVal itemName As ItemNameEnum) As String

        ''' <summary>
        ''' The value is stored as a string too, so the caller must format numbers before storing;
        ''' reading back with the same key returns it.
        ''' </summary>
        Sub SetFunktionItemValue(ByVal itemName As ItemNameEnum, ByVal value As String)
#End Region

    End Interface
End Namespace
