' Loads customer rows from a Jet database into the DataGrid with a styled column layout, then
' offers four buttons that each print the form in a different way. Each button builds a
' C1PrintDocument in the same order: set units and page areas, call StartDoc, render blocks, call
' EndDoc, and then show the document in a modal frmPreview. The grid binding and table style set
' up on Load are what the later renderings capture. The handlers share no state other than the
' form's controls.
Option Strict Off
Option Explicit On 

Imports Microsoft.VisualBasic
#If TRIAL Then
Imports C1.C1PrintDocument
Imports C1.Win.C1PrintPreview
#Else
Imports C1.C1PrintDocument
Imports C1.Win.C1PrintPreview
#End If


Public Class frmGrid2
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.

        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

#End Region


    Private Sub frmGrid2_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The database path is fixed, so NWIND.MDB must exist in this folder or the Fill call
        ' below throws.
        Dim dir As String = "C:\Program files\ComponentOne Studio.NET\Common"

        Dim con As OleDb.OleDbConnection = New OleDb.OleDbConnection

        'Connection
        con.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;" _
        & "Password="""";" _
        & "User ID=Admin;" _
        & "Data Source=" + dir + "\NWIND.MDB;" _
        & "Mode=Share Deny None;" _
        & "Extended Properties="""";" _
        & "Jet OLEDB:System database="""";" _
        & "Jet OLEDB:Registry Path="""";" _
        & "Jet OLEDB:Database Password="""";" _
        & "Jet OLEDB:Engine Type=4;" _
        & "Jet OLEDB:Database Locking Mode=0;" _
        & "Jet OLEDB:Global Partial Bulk Ops=2;" _
        & "Jet OLEDB:Global Bulk Transactions=1;" _
        & "Jet OLEDB:New Database Password="""";" _
        & "Jet OLEDB:Create System Database=False;" _
        & "Jet OLEDB:Encrypt Database=False;" _
        & "Jet OLEDB:Don't Copy Locale on Compact=False;" _
        & "Jet OLEDB:Compact Without Replica Repair=False;" _
        & "Jet OLEDB:SFP=False"

        ' The connection is never opened here because Fill opens a closed connection itself and
        ' closes it again afterwards. The ORDER BY keeps rows grouped by country, then city,
        ' company and contact.
        Dim da As OleDb.OleDbDataAdapter = New OleDb.OleDbDataAdapter

        'Select Command
        da.SelectCommand = New OleDb.OleDbCommand("Select Country,City,CompanyName,ContactName From Customers Order By Country,City,CompanyName,ContactName", con)

        Dim ds As DataSet = New DataSet

        'Creates a DataTable named Table and fills it with data
        da.Fill(ds)

        'Bind the grid to the DataTable in the DataSet
        DataGrid1.SetDataBinding(ds, "Table")

        ' The style is used only because its MappingName matches "Table", the default name Fill
        ' gives the DataTable. With any other name, the grid would keep its default columns.
        Dim ts As DataGridTableStyle = New DataGridTableStyle
        ts.MappingName = "Table"
        ts.BackColor = Color.Cornsilk
        ts.AlternatingBackColor = Color.FloralWhite
        ts.HeaderBackColor = Color.LightSalmon

        ' Adds one text column per DataColumn at a fixed width of 80, so the four selected fields
        ' give a layout 320 wide. Caption falls back to ColumnName when unset, so the headers show
        ' the field names.
        For Each col As DataColumn In ds.Tables("Table").Columns
            Dim c As New DataGridTextBoxColumn
            c.MappingName = col.ColumnName
            c.HeaderText = col.Caption
            c.Width = 80
            ts.GridColumnStyles.Add(c)
        Next

        ' The style takes effect once it is added to TableStyles, even though the binding was set
        ' earlier.
        DataGrid1.TableStyles.Add(ts)

    End Sub

    Private Sub btnPrintForm_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPrintForm.Click
#Region "Form"
        ' Builds a document with explanatory text, a picture of the whole form, and more text, all
        ' in 12-point Times.
        Dim pd As New C1PrintDocument
        Dim sty As New C1DocStyle(pd)
        sty.Font = New Font("Times New Roman", 12)
        With pd
            ' Twips are 1440 per inch, so every numeric size set on a document in this form is
            ' read in twips.
            .DefaultUnit = UnitTypeEnum.Twip
            ' Render calls are only valid between StartDoc and EndDoc, and EndDoc must run before
            ' the document is given to the preview.
            .StartDoc()
            .RenderBlockText("A Form is a representation of any window displayed in your application. The Form class can be used to create standard, tool, borderless, and floating windows. You can also use the Form class to create modal windows such as a dialog box. A special kind of form, the multiple document interface (MDI) form, can contain other forms called MDI child forms. ", sty)
            ' A single-space block acts as a blank spacer paragraph between blocks.
            .RenderBlockText(" ")

            ' Renders the form as an image, as it currently appears on screen.
            .RenderBlockControlImage(Me)
            .RenderBlockText(" ")
            .RenderBlockText("You can use a form as the starting class in your application by placing a method called Main in the class. In the Main method add code to create and show the form. You will also need to add the [STAThread] attribute to the Main method in order for the form to run. When the starting form is closed, the application is also closed.", sty)

            .EndDoc()
        End With  'pd

        ' show preview dialog
        Dim pv As New frmPreview
        pv.C1PrintPreview1.Document = pd
        ' ShowDialog blocks until the preview is closed, so Dispose runs only after the user is
        ' done. This handler does not clear the preview's Document first, unlike the others.
        pv.ShowDialog()
        pv.Dispose()
#End Region
    End Sub

    Private Sub btnPrintCtrl_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPrintCtrl.Click

#Region "Form Controls"
        ' Three styles are used: styT for centred bold dark-red titles, sty for body text, and
        ' styP to indent the control images.
        Dim pd As New C1PrintDocument
        ' define styles
        Dim styT As New C1DocStyle(pd)           ' for titles...
        styT.Font = New Font("Times New Roman", 14, FontStyle.Bold)
        styT.TextColor = Color.DarkRed
        styT.TextAlignHorz = AlignHorzEnum.Center
        Dim sty As New C1DocStyle(pd)
        sty.Font = New Font("Times New Roman", 12)
        sty.TextAlignHorz = AlignHorzEnum.General
        Dim styP As New C1DocStyle(pd)

        With pd
            .DefaultUnit = UnitTypeEnum.Twip

            ' Ten twips is 1/144 inch, so the header and footer take almost no page space.
            .PageHeader.Height = 10
            .PageFooter.Height = 10

            .StartDoc()

            ' The indent is set after StartDoc but before styP is first used, which is early
            ' enough to take effect.
            styP.Spacing.Left = 10
            .RenderBlockText("Form controls with DataGrid", styT)
            .RenderBlockText(" ")
            .RenderBlockText("This control presents a list of items that the user can navigate by using the keyboard or the scrollbar on the right side of the control. The user can place a check mark by one or more items and the checked items can be navigated with the CheckedListBox.CheckedItemCollection and CheckedListBox.CheckedIndexCollection.", sty)
            ' The two Nothing arguments leave the optional parameters unset, so only styP is
            ' applied to the CheckedListBox image.
            .RenderBlockControlImage(Me.CheckedListBox1, Nothing, Nothing, styP)

            .RenderBlockText(" ")
            .RenderBlockText("Typically the PictureBox is used to display graphics from a bitmap, metafile, icon, JPEG, GIF or PNG file.", sty)
            .RenderBlockControlImage(Me.PictureBox1, Nothing, Nothing, styP)

            .RenderBlockText(" ")
            .RenderBlockText("Use the DataGrid control to display the fields of a data source as columns in a table. Each row in the DataGrid control represents a record in the data source. The DataGrid control supports selection, editing, deleting, paging, and sorting.", sty)
            .RenderBlockText(" ")
            .RenderBlockControlImage(Me.DataGrid1, Nothing, Nothing, styP)

            .EndDoc()

        End With  'pd

        ' show preview dialog
        Dim pv As New frmPreview
        pv.C1PrintPreview1.Document = pd
        pv.ShowDialog()
        ' Clears the preview's document before disposing the dialog, so the viewer no longer
        ' references pd.
        pv.C1PrintPreview1.Document = Nothing
        pv.Dispose()
#End Region    'Form Controls
    End Sub

    Private Sub btnPrintGrid_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPrintGrid.Click

#Region "DataGrid"
        ' Renders the grid as a printable table rather than as a picture, so its rows can run
        ' across pages.
        Dim pd As New C1PrintDocument
        With pd
            ' page settings
            .DefaultUnit = UnitTypeEnum.Twip
            .PageHeader.Height = 20
            .PageFooter.Height = 20
            .PageHeader.RenderText.Style.TextAlignHorz = AlignHorzEnum.Near
            ' The bracketed PageNo and PageCount fields are filled in per page, giving text such
            ' as "Page 2 of 3".
            .PageHeader.RenderText.Text = "Printing header...Page [@@PageNo@@] of [@@PageCount@@]"
            .PageFooter.RenderText.Style.TextAlignHorz = AlignHorzEnum.Near
            .PageFooter.RenderText.Style.TextAlignVert = AlignVertEnum.Near
            .PageFooter.RenderText.Text = "Printing footer...Page [@@PageNo@@] of [@@PageCount@@]"
            .StartDoc()

            .RenderBlockText("The appearance of the displayed grid (or grids) can be further modified by creating DataGridTableStyle objects and adding them to the GridTableStylesCollection, which is accessed through the TableStyles property. For example, if the DataSource is set to a DataSet containing three DataTable objects, you can add three DataGridTableStyle objects to the collection, one for each table. To synchronize each DataGridTableStyle object with a DataTable, set the MappingName of the DataGridTableStyle to the TableName of the DataTable.")
            .RenderBlockText(" ")
            ' BodyAreaSize.Width is read after the header and footer are set, and fits the grid to
            ' the printable body width between the margins.
            .RenderBlockC1Printable(DataGrid1, .BodyAreaSize.Width)
            .RenderBlockText(" ")
            .RenderBlockText("To create a customized view of a table, create a collection of DataGridColumnStyle objects, and set each column's MappingName to the ColumnName of a column that you want to show in the grid. To hide a column, set its MappingName to something other than a valid ColumnName.")

            .EndDoc()
        End With

        ' show report...
        Dim pv As New frmPreview
        pv.C1PrintPreview1.Document = pd
        pv.ShowDialog()
        pv.C1PrintPreview1.Document = Nothing
        pv.Dispose()

#End Region     'DataGrid
    End Sub

    ''' <summary>
    ''' Passes the whole form to RenderBlockControlSmart, letting the library choose how the form
    ''' and its child controls are rendered, with near-zero header and footer heights.
    ''' </summary>
    Private Sub btnSmart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSmart.Click
        'get document
        Dim pd As New C1PrintDocument
        With pd
            ' page settings
            .DefaultUnit = UnitTypeEnum.Twip
            .PageHeader.Height = 10
            .PageFooter.Height = 10
            .StartDoc()

            .RenderBlockControlSmart(Me)
            .EndDoc()
        End With  'pd

        ' show preview dialog
        Dim pv As New frmPreview
        pv.C1PrintPreview1.Document = pd
        ' As in the other handlers, the preview is modal, and its document is cleared before the
        ' dialog is disposed.
        pv.ShowDialog()
        pv.C1PrintPreview1.Document = Nothing
        pv.Dispose()

    End Sub

End Class
