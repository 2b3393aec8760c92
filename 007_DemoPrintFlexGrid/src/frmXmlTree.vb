Imports System.ComponentModel
Imports C1.Win.C1FlexGrid

Partial Public Class frmXmlTree
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Private Sub frmXmlTree_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Set up the columns for the Trees and Charts example
        With fg
            .Rows.Count = 1
            .Cols.Count = 2
            .Cols.Fixed = 0
            .ExtendLastCol = True
            .Item(0, 0) = "Element"
            .Item(0, 1) = "Text"
            .Tree.Column = 0
            .Tree.Style = TreeStyleFlags.Simple
            .Cols(0).AllowEditing = False
            .Styles.Normal.Border.Style = BorderStyleEnum.None
            .Styles.Normal.TextAlign = TextAlignEnum.LeftCenter
            .Styles.Normal.WordWrap = False
            With .Styles.Add("Data")
                .BackColor = SystemColors.Control
            End With
        End With ' fg
    End Sub
    Private Sub GetXMLData(ByVal node As System.Xml.XmlNode, ByVal level As Integer)
        ' not interested in comment nodes
        If node.NodeType = Xml.XmlNodeType.Comment Then Exit Sub

        ' add a new row for the node
        Dim row As Integer = fg.Rows.Count
        fg.Rows.Add()
        fg.Item(row, 0) = node.Name
        ' With exactly one child, that child gets no row of its own. Its InnerText goes in column
        ' 1. A node with no children gets only its name.
        If node.ChildNodes.Count = 1 Then
            ' if the node only has one child then put its text in another column
            fg.Item(row, 1) = node.InnerText
            fg.SetCellStyle(row, 1, fg.Styles("Data"))
        End If
        Dim n As System.Xml.XmlNode = node.SelectSingleNode("Name")
        If Not n Is Nothing Then
            ' if the Name tag was found then associate it with this row
            fg.Rows(row).UserData = n.InnerText
        End If
        If node.ChildNodes.Count > 1 Then
            ' this is a tree node...set the child level of the row
            fg.Rows(row).IsNode = True
            ' Level follows recursion depth, so top-level children sit at 0.
            fg.Rows(row).Node.Level = level
            ' recursively call this routine for each child node
            Dim child As System.Xml.XmlNode
            For Each child In node.ChildNodes
                GetXMLData(child, level + 1)
            Next
        End If
    End Sub
    Private Sub fg_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles fg.DoubleClick
        ' expand or collapse tree nodes by a mouse double click in the leftmost column
        If fg.MouseCol = 0 Then
            ToggleNodeState()
        End If
    End Sub
    Private Sub fg_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles fg.KeyPress
        ' expand or collapse tree nodes by a carriage return
        If e.KeyChar = vbCr Then
            ToggleNodeState()
        End If
    End Sub
    Private Sub ToggleNodeState()
        ' expand or collapse tree nodes
        If fg.Row < 0 Then Exit Sub
        Dim r As Row = fg.Rows(fg.Row)
        If r.IsNode Then
            r.Node.Collapsed = Not r.Node.Collapsed
        End If
    End Sub
    Private Sub fg_BeforeEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles fg.BeforeEdit
        ' don't allow editing of tree node rows
        Dim r As Row = fg.Rows(fg.Row)
        If r.IsNode Then e.Cancel = True
    End Sub

    Private Sub btnLoad_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLoad.Click
        ' load a sample xml file.
        Dim s As String = Application.ExecutablePath
        ' The executable path must contain a bin folder. If it does not, IndexOf returns -1 and
        ' Substring throws, so Test.xml is read from the folder above bin.
        s = s.Substring(0, s.IndexOf(IO.Path.DirectorySeparatorChar & "bin"))
        Dim doc As System.Xml.XmlDocument = New System.Xml.XmlDocument
        doc.XmlResolver = Nothing
        doc.Load(IO.Path.Combine(s, "Test.xml"))
        ' Repainting is held off while rows are added one at a time.
        fg.Redraw = False
        ' Keeping only the fixed header row clears the previous load, so loading again replaces
        ' rows instead of appending them.
        fg.Rows.Count = 1
        ' we'll iterate through the root node's children.  This avoids the blank node that otherwise
        ' is displayed alongside nodes with no parent.  If the root node had siblings (several root 
        ' nodes) then we could display them all here.
        GetXMLData(doc.ChildNodes(1), 0)
        fg.AutoSizeCol(0)
        ' Nodes down to level 2 start expanded.
        fg.Tree.Show(2)
        fg.Redraw = True
        Button1.Enabled = True
        Button2.Enabled = True
    End Sub

    ''' <summary>
    ''' This form must be an MDI child of MainFrm, or the cast fails.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' print using the print dialog
        CType(MdiParent, MainFrm).InternalPrintGrid(fg)
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        ' print preview
        CType(MdiParent, MainFrm).ShowGrid(fg)
    End Sub
End Class
