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
    ''' RaiseEvent does nothing when no host handler is attached, so hosts may ignore any of these
    ''' events.
    ''' </summary>
    Public Event BeforeTableCell As BeforeTableCellEventHandler


    Public Event BeforeUserPage As BeforeUserPageEventHandler


    Public Event BeforeUserScroll As BeforeUserScrollEventHandler


    Public Event SavingDoc As SavingDocEventHandler

    Public Event ReadyStateChange As ReadyStateChangeEventHandler

    Public Event OnNewLine As OnNewLineEventHandler

    Public Event LoadingDoc As LoadingDocEventHandler

    Public Event LayoutThumbnails As LayoutThumbnailsEventHandler

    Public Event OnError As OnErrorEventHandler

    Public Event OnEndPage As OnEndPageEventHandler

    Public Event BeforeUserZoom As BeforeUserZoomEventHandler

End Class
