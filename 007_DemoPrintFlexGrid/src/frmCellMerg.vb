' Loads customer rows from a Jet database into the fgBound grid and merges equal neighbouring
' cells column by column. After loading it enables Button1 and Button2, which pass the grid to the
' MainFrm MDI parent for printing or showing.
Imports System.Data.OleDb
Public Class frmCellMerg

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Requires the form to be an MDI child of MainFrm; the cast or the call fails otherwise.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        DirectCast(Me.MdiParent, MainFrm).InternalPrintGrid(fgBound)
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        DirectCast(Me.MdiParent, MainFrm).ShowGrid(fgBound)
    End Sub

    Private Sub btnGetData_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGetData.Click
        Dim strFolder As String
        Dim oleCon As OleDbConnection
        Dim oleDA As OleDbDataAdapter
        Dim dataSet As DataSet
        Dim i As Integer

        ' The path is fixed, so Fill throws if NWIND.MDB is not in this folder.
        strFolder = "C:\Program files\ComponentOne Studio.NET\Common"

        oleCon = New OleDbConnection
        oleDA = New OleDbDataAdapter
        dataSet = New DataSet
        oleCon.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;" + _
        "Password=""""" + _
          ";User ID=Admin" + _
            ";Data Source=" + strFolder + "\NWIND.MDB" + _
              ";Mode=Share Deny None" + _
                ";Extended Properties=""""" + _
                  ";Jet OLEDB:System database=""""" + _
                    ";Jet OLEDB:Registry Path=""""" + _
                      ";Jet OLEDB:Database Password=""""" + _
                        ";Jet OLEDB:Engine Type=4" + _
                          ";Jet OLEDB:Database Locking Mode=0" + _
                            ";Jet OLEDB:Global Partial Bulk Ops=2" + _
                              ";Jet OLEDB:Global Bulk Transactions=1" + _
                                ";Jet OLEDB:New Database Password=""""" + _
                                  ";Jet OLEDB:Create System Database=False" + _
                                    ";Jet OLEDB:Encrypt Database=False" + _
                                      ";Jet OLEDB:Don't Copy Locale on Compact=False" + _
                                        ";Jet OLEDB:Compact Without Replica Repair=False" + _
                                          ";Jet OLEDB:SFP=False"

        ' Sorting by the displayed columns puts equal values on adjacent rows, which merging needs
        ' in order to join them.
        oleDA.SelectCommand = New OleDbCommand( _
           "Select Country,City,CompanyName,ContactName From Customers Order By Country,City,CompanyName,ContactName", _
           oleCon)
        ' Fill opens and closes the connection itself and puts the rows in Tables(0).
        oleDA.Fill(dataSet)
        fgBound.DataSource = dataSet.Tables(0)
        ' RestrictCols lets a cell merge only where the cells to its left also merge, so a City
        ' run stays within one Country.
        fgBound.AllowMerging = C1.Win.C1FlexGrid.AllowMergingEnum.RestrictCols
        ' Starts after the fixed columns so only data columns merge.
        For i = fgBound.Cols.Fixed To fgBound.Cols.Count - 1
            fgBound.Cols(i).AllowMerging = True
        Next
        fgBound.Cols(0).Width = fgBound.Rows.DefaultSize
        ' Printing and showing are enabled only once data is bound.
        Me.Button1.Enabled = True
        Me.Button2.Enabled = True
    End Sub
End Class
