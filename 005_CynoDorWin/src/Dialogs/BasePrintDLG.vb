' Provides a print-preview dialog base built on UltraPrintPreviewDialog that subclasses use to
' show an UltraPrintDocument. Each constructor first prepares the document, then calls
' InitPageSettings, which caches the printable width and height (swapped for landscape, then
' shrunk by part of the bottom and right margins) and the left and top margins in fields.
' Subclasses read those cached values through the protected Document* properties and can refresh
' them with ResetPageSettings. On every layout pass the dialog sets its title from the document
' name and relabels the toolbar tools in German, hiding a few; when page setup opens, it hides the
' network button and turns on metric units.
Imports CynoDor.Win.Fehler
Imports Infragistics.Win

Namespace Dialogs

    ''' <summary>
    ''' Basisklasse (abstrakt) für alle Dialoge auf die Infragistics.Win.Printing.PrintPreviewDialog basiert.
    ''' </summary>
    ''' <remarks></remarks>
    Partial Public Class BasePrintDLG
        Inherits Infragistics.Win.Printing.UltraPrintPreviewDialog

#Region " Members "

        ''' <summary>
        ''' Usable print width in page units; stays 0 if InvalidPrinterException is thrown in
        ''' InitPageSettings.
        ''' </summary>
        Private mInnerWidth As Integer
        Private mInnerHeight As Integer
        ''' <summary>
        ''' Cached left and top margins, read back through DocumentLeft and DocumentTop.
        ''' </summary>
        Private mLeft As Integer
        Private mTop As Integer

#End Region ' Members

#Region " Dialog "

        ''' <summary>
        ''' Leerer Konstruktor
        ''' </summary>
        ''' <remarks></remarks>
        Protected Sub New()
            MyBase.New()
            'InitializeComponent negativ
            Me.UltraPrintDocument1 = New Infragistics.Win.Printing.UltraPrintDocument()

            InitializeComponent()

            ' Initialisieren geerbter Member
            InitDocument()
            ' Must follow InitDocument so the cached dimensions are computed from the preset
            ' margins rather than the document defaults.
            InitPageSettings()
        End Sub

        ''' <summary>
        ''' Shows the passed document (the dialog's own when it is Nothing). No InitDocument here,
        ''' so the cached values use the document's own default margins instead of the presets.
        ''' </summary>
        Protected Sub New(ByVal document As Infragistics.Win.Printing.UltraPrintDocument)
            MyBase.New()
            'InitializeComponent negativ
            Me.UltraPrintDocument1 = New Infragistics.Win.Printing.UltraPrintDocument()

            InitializeComponent()
            ' When Nothing is passed, the document created just above stays in use, and the
            ' inherited Document property is left as InitializeComponent set it.
            If document IsNot Nothing Then
                Me.UltraPrintDocument1 = document
                ' Pointing the preview at the same document keeps what is shown consistent with
                ' the dimensions InitPageSettings caches from it.
                Me.Document = Me.UltraPrintDocument1
            End If
            ' Initialisieren geerbter Member
            InitPageSettings()
        End Sub

#End Region ' Dialog

#Region " Document "

        ''' <summary>
        ''' Setzen des Seiten Margins auf 40 (Standardwert)
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub InitDocument()
            ' Margins are in hundredths of an inch, so the left and right presets of 40 are 0.4
            ' inch, and the top margin cached as DocumentTop is 0.
            UltraPrintDocument1.DefaultPageSettings.Margins.Top = 0
            UltraPrintDocument1.DefaultPageSettings.Margins.Bottom = 50
            UltraPrintDocument1.DefaultPageSettings.Margins.Left = 40
            UltraPrintDocument1.DefaultPageSettings.Margins.Right = 40
        End Sub

        ''' <summary>
        ''' Ermitteln der PageSettings
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub InitPageSettings()
            Try
                With UltraPrintDocument1.DefaultPageSettings
                    ' PrintableArea is treated as portrait-oriented, so in landscape its width and
                    ' height are exchanged; e.g. 800 by 1100 becomes width 1100, height 800.
                    If UltraPrintDocument1.DefaultPageSettings.Landscape Then
                        mInnerHeight = CType(.PrintableArea.Width, Integer)
                        mInnerWidth = CType(.PrintableArea.Height, Integer)
                    Else
                        mInnerWidth = CType(.PrintableArea.Width, Integer)
                        mInnerHeight = CType(.PrintableArea.Height, Integer)
                    End If
                    ' Read after the size so the margins cached are the ones on the same page
                    ' settings.
                    mLeft = .Margins.Left
                    mTop = .Margins.Top
                    'für Unterschrift frei lassen
                    mInnerHeight -= .Margins.Bottom - 30
                    'für Layout frei lassen
                    mInnerWidth -= .Margins.Right - 30
                End With
            Catch ex As System.Drawing.Printing.InvalidPrinterException
            End Try
        End Sub

        ''' <summary>
        ''' These properties return values cached at construction or at the last ResetPageSettings;
        ''' later page-setup changes are not reflected until ResetPageSettings is called.
        ''' </summary>
        Protected ReadOnly Property DocumentLeft As Integer
            Get
                Return mLeft
            End Get
        End Property

        Protected ReadOnly Property DocumentTop As Integer
            Get
                Return mTop
            End Get
        End Property

        Protected ReadOnly Property DocumentHeight As Integer
            Get
                Return mInnerHeight
            End Get
        End Property

        Protected ReadOnly Property DocumentWidth As Integer
            Get
                Return mInnerWidth
            End Get
        End Property

#End Region ' Document

#Region " Event Handler "

        ''' <summary>
        ''' Titel setzen und Steuerelemente anpassen
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Private Sub BasePrintDLG_Layout(ByVal sender As Object, ByVal e As System.Windows.Forms.LayoutEventArgs) Handles Me.Layout
            Dim Ctrl As Control
            Try
                ' Layout can run before a document is assigned; without one there is no name for
                ' the title and nothing to relabel.
                If Document Is Nothing Then Exit Sub

                ' Layout fires repeatedly, so the title and the tool changes below are reapplied
                ' each time; every step only sets properties, so repeating them gives the same
                ' result.
                Text = "Druckvorschau " & Document.DocumentName

                For Each Ctrl In Controls()
                    If TypeOf Ctrl Is UltraWinToolbars.UltraToolbarsDockArea Then
                        ' Tools are reached through the manager rather than the dock area, so the
                        ' first dock area found is enough, which is why the loop exits after it.
                        Dim Manager As UltraWinToolbars.UltraToolbarsManager = (CType(Ctrl, UltraWinToolbars.UltraToolbarsDockArea)).ToolbarsManager

                        ' Any exception thrown by ModifyTool or HideTool in this block ends the
                        ' remaining changes for this pass and is reported by the Catch below.
                        Manager.ShowQuickCustomizeButton = False
                        ModifyTool(Manager, "File", "&Datei", "Vorschau")
                        ModifyTool(Manager, "Print", "Drucken", "Drucken")
                        ModifyTool(Manager, "Page Setup", "&Seite einrichten", "Seite einrichten")
                        ModifyTool(Manager, "Exit", "&Beenden", "Beenden")
                        ModifyTool(Manager, "View", "&Ansicht", "Ansicht")
                        ' Hidden here; the later ModifyTool call for the same key only changes its
                        ' texts, so it stays hidden.
                        HideTool(Manager, "Thumbnails")
                        ModifyTool(Manager, "Zoom In", "&Vergrößern", "Vergrößern")
                        ModifyTool(Manager, "Zoom Out", "V&erkleinern", "Verkleinern")
                        ModifyTool(Manager, "Whole Page", "F&ensterhöhe", "Fensterhöhe")
                        HideTool(Manager, "Margin Width")
                        ModifyTool(Manager, "Page Width", "&Fensterbreite", "Fensterbreite")
                        ' Hidden here; the later ModifyTool call for "Go To" only sets caption and
                        ' texts and leaves it hidden.
                        HideTool(Manager, "Go To")
                        ModifyTool(Manager, "Tools", "Werkzeu&ge", "Werkzeuge")
                        ModifyTool(Manager, "Hand Tool", "&Hand-Werkzeug", "Hand-Werkzeug")
                        ModifyTool(Manager, "Snapshot Tool", "&Schnappschuss-Werkzeug", "Schnappschuss-Werkzeug")
                        ModifyTool(Manager, "Dynamic Zoom Tool", "&Dynamischer Zoom", "Dynamischer Zoom")
                        ModifyTool(Manager, "Zoom In Tool", "&Vergrößern", "Vergrößern")
                        ModifyTool(Manager, "Zoom Out Tool", "V&erkleinern", "Verkleinern")
                        ModifyTool(Manager, "Continuous", "Fortlaufend", "Fortlaufend")
                        ModifyTool(Manager, "Page Layout", "Seiten&layout", "Seitenlayout")
                        ModifyTool(Manager, "Go To", "Gehe Zu", "Gehe Zu")
                        ModifyTool(Manager, "First Page", "Erste Seite", "Erste Seite")
                        ModifyTool(Manager, "Previous Page", "Vorherige Seite", "Vorherige Seite")
                        ModifyTool(Manager, "Current Page", "Aktuelle Seite", "Aktuelle Seite")
                        ModifyTool(Manager, "Next Page", "Nächste Seite", "Nächste Seite")
                        ModifyTool(Manager, "Last Page", "Letzte Seite", "Letzte Seite")
                        ModifyTool(Manager, "Zoom Increments", "Zoomstufen", "Zoomstufen")
                        ModifyTool(Manager, "Reduce Page Thumbnails", "Miniaturansicht verkleinern", "Miniaturansicht verkleinern")
                        ModifyTool(Manager, "Enlarge Page Thumbnails", "Miniaturansicht vergrößern", "Miniaturansicht vergrößern")
                        ModifyTool(Manager, "Thumbnails", "Miniaturansicht", "Miniaturansicht")
                        ModifyTool(Manager, "ClosePreview", "&Schließen", "Schließen")
                        HideTool(Manager, "Previous View")
                        HideTool(Manager, "Next View")

                        ' Stops after the first toolbar dock area, as all tools were already
                        ' reached through its manager.
                        Exit For
                    End If
                Next

            Catch ex As Exception
                ' Fehlermeldung ausgeben
                Fehler.Message.Show(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Liefert die Flag ShowNetwork = False => damit wird die 
        ''' Schaltfläche "Netzwerk..." im Standarddialog nicht angezeigt.
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Private Sub BasePrintDLG_PageSetupDialogDisplaying(ByVal sender As Object, ByVal e As Infragistics.Win.Printing.PageSetupDialogDisplayingEventArgs) Handles MyBase.PageSetupDialogDisplaying
            Try
                ' Message resolves to Fehler.Message through the file's Imports, the same reporter
                ' the Layout handler uses.
                e.Dialog.ShowNetwork = False  ' Schaltfläche Nezwerk unterdrücken
                ' EnableMetric lets the page-setup dialog show and accept margin values in metric
                ' units.
                e.Dialog.EnableMetric = True  ' Metrik umsetzen
            Catch ex As Exception
                ' Fehlermeldung ausgeben
                Message.Show(ex)
            End Try
        End Sub

#End Region ' Event Handler

#Region " methods "

        ''' <summary>
        ''' Call this after changing the document's page settings so DocumentWidth, DocumentHeight,
        ''' DocumentLeft and DocumentTop are recomputed from them.
        ''' </summary>
        Protected Sub ResetPageSettings()
            InitPageSettings()
        End Sub

        ''' <summary>
        ''' Verstecken eines definierten Tools
        ''' </summary>
        ''' <param name="utbManager"></param>
        ''' <param name="toolName"></param>
        ''' <remarks></remarks>
        Private Sub HideTool(ByVal utbManager As UltraWinToolbars.UltraToolbarsManager, ByVal toolName As String)
            ' SharedProps applies the change to every instance of the tool, so it disappears from
            ' the toolbar and the menu alike.
            utbManager.Tools(toolName).SharedProps.Visible = False
        End Sub

        ''' <summary>
        ''' Eigenschaften eines Tools anpassen
        ''' </summary>
        ''' <param name="utbManager"></param>
        ''' <param name="toolName"></param>
        ''' <param name="caption"></param>
        ''' <param name="toolTip"></param>
        ''' <remarks></remarks>
        Private Sub ModifyTool(ByVal utbManager As UltraWinToolbars.UltraToolbarsManager, ByVal toolName As String, ByVal caption As String, ByVal toolTip As String)
            ' The caption, status-bar text and tooltip are all set on SharedProps, so every place
            ' the tool appears shows the same German texts.
            utbManager.Tools(toolName).SharedProps.Caption = caption
            utbManager.Tools(toolName).SharedProps.StatusText = toolTip
            utbManager.Tools(toolName).SharedProps.ToolTipText = toolTip
        End Sub

#End Region ' methods

    End Class

End Namespace
