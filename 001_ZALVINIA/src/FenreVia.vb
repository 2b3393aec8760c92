Imports System.Windows.Forms.Design
Imports C1.Win.C1PrintPreview
Imports C1.C1PrintDocument

Partial Public Class FenreVia
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' WithEvents lets methods in this class handle these buttons' events through Handles clauses,
    ''' and Friend keeps the buttons reachable from elsewhere in the assembly.
    ''' </summary>
    Friend WithEvents PreviewToolBarButton5 As C1.Win.C1PrintPreview.PreviewToolBarButton
    Friend WithEvents PreviewToolBarButton4 As C1.Win.C1PrintPreview.PreviewToolBarButton
    Friend WithEvents PreviewToolBarButton3 As C1.Win.C1PrintPreview.PreviewToolBarButton
    Friend WithEvents PreviewToolBarButton2 As C1.Win.C1PrintPreview.PreviewToolBarButton
    Friend WithEvents PreviewToolBarButton1 As C1.Win.C1PrintPreview.PreviewToolBarButton

    ''' <summary>
    ''' Builds the preview stack and its defaults; every render object and style below takes Doc, so
    ''' Doc must be created before them and before the preview is pointed at it.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Doc = New C1.C1PrintDocument.C1PrintDocument
        DocPreview = New C1.Win.C1PrintPreview.C1PrintPreview
        DocPreview.Dock = DockStyle.Fill
        DocPreview.Document = Doc
        Controls.Add(DocPreview)
        ' Routes the document's NewPageStarted and the preview's PageChanged events to this
        ' control's own handler methods, once Doc is already attached to the preview.
        AddHandler Doc.NewPageStarted, AddressOf Doc_NewPageStarted
        AddHandler DocPreview.PageChanged, AddressOf DocPreview_PageChanged

        m_AbortWindow = New AbortWin
        m_ATextPage = "Now printing Page %d of"
        m_ADevice = "on the %s"
        m_ShowAbortWin = True
        m_headerStyle = New C1DocStyle(Doc)
        ' m_CurStyle starts as the document's own Style object rather than a new C1DocStyle,
        ' unlike m_headerStyle.
        m_CurStyle = Doc.Style
        m_styles = New FenreViaStyles(Me)
        CurrentTableRO = New RenderTable(Doc)
        CurrentImageRO = New RenderImage(Doc)
        CurrentTextRO = New RenderText(Doc)
        m_PicRO = New RenderImage(Doc)
        m_TablePen = New Unit(0, UnitTypeEnum.Twips)
        m_TablePenLR = New Unit(0, UnitTypeEnum.Twips)
        m_TablePenTB = New Unit(0, UnitTypeEnum.Twips)
        m_TableSepCol = "|"c
        m_TableSepRow = ";"c
        m_TableBorder = TableBorderSettings.tbAll
        ' Margins are held as strings with a twips suffix; 1440 twips make one inch, so each side
        ' defaults to a one-inch margin, while header and footer start at zero.
        m_top = "1440tw"
        m_bottom = "1440tw"
        m_left = "1440tw"
        m_right = "1440tw"
        m_header = "0tw"
        m_footer = "0tw"
        ' The default font is 12-point Arial, since the Font(String, Single) constructor measures
        ' size in points.
        Font = New Font("Arial", 12)
    End Sub

    ''' <summary>
    ''' RaiseEvent does nothing when no host handler is attached, so hosts may ignore any of these
    ''' events.
    ''' </summary>
    Public Event BeforeTableCell As BeforeTableCellEventHandler

    Public Event AfterTableCell As AfterTableCellEventHandler


    Public Event BeforeUserPage As BeforeUserPageEventHandler


    Public Event BeforeUserScroll As BeforeUserScrollEventHandler


    Public Event SavingDoc As SavingDocEventHandler

    Public Event ReadyStateChange As ReadyStateChangeEventHandler

    Public Event OnNewLine As OnNewLineEventHandler

    Public Event LoadingDoc As LoadingDocEventHandler

    Public Event LayoutThumbnails As LayoutThumbnailsEventHandler

    Public Event OnError As OnErrorEventHandler

    Public Event OnEndPage As OnEndPageEventHandler

    ''' <summary>
    ''' Each event's handler signature is fixed by its named delegate type, so host handlers must
    ''' match that delegate.
    ''' </summary>
    Public Event BeforeUserZoom As BeforeUserZoomEventHandler

End Class
