' Fills a list view that compares one recipe model's field values across systems, then shows the
' form. Each entry of the tuple's fourth item adds one column holding that system's values, with
' one row per field.
Imports BeltadorEngine3.BeltadorData
Imports BeltadorNeighborhood
Public Class RecipeReconciliationDetails
    Public Sub SetDifferences(sModel As String, tupDiffGram As Tuple(Of List(Of String), List(Of String), Dictionary(Of String, List(Of Tuple(Of String, String, BeltadorDataMismatch))), Dictionary(Of String, Tuple(Of ProcessSystem, BeltadorSystem, Table, DataSet))))
        For Each dr In tupDiffGram.Item4.Values
            Dim sysLink As BeltadorSystem = dr.Item2
            Dim procsys As ProcessSystem = dr.Item1
            Dim ds As DataSet = dr.Item4
            ' Rows are built once, from the first system's columns. Fields that only later systems
            ' have get no row; a field a later system lacks gets a blank cell.
            If lvDifferences.Columns.Count = 0 Then
                Dim chColumnHeader As New ColumnHeader
                chColumnHeader.Text = "Field"
                lvDifferences.Columns.Add(chColumnHeader)
                For Each dc As DataColumn In ds.Tables(0).Columns
                    Dim lviNew As ListViewItem = lvDifferences.Items.Add(dc.ColumnName)
                    lviNew.Tag = dc.ColumnName
                Next
            End If
            Dim cheader As New ColumnHeader
            cheader.Text = sysLink.Display
            lvDifferences.Columns.Add(cheader)
            ' Looks up the model's record in the first table by the process system's model field,
            ' doubling single quotes so a model such as A'1 matches as 'A''1'. Only the first
            ' match is shown.
            Dim dra() As DataRow = ds.Tables(0).Select(procsys.RecipeModelField & "='" & Replace(sModel, "'", "''") & "'")
            For ctr = 0 To ds.Tables(0).Columns.Count - 1
                For Each lvi As ListViewItem In lvDifferences.Items
                    ' Rows are matched to table columns by the column name kept in the row's Tag.
                    If lvi.Tag = ds.Tables(0).Columns(ctr).ColumnName Then
                        If dra.Length = 0 Then
                            lvi.SubItems.Add("")
                        Else
                            lvi.SubItems.Add(dra(0).Item(ds.Tables(0).Columns(ctr).ColumnName).ToString)
                        End If
                    End If
                Next
            Next
            ' Each pass adds one column, so one blank cell is enough to keep every row aligned.
            ' For example, a field absent from the second system still ends with three cells.
            For Each lvi As ListViewItem In lvDifferences.Items
                If lvi.SubItems.Count < lvDifferences.Columns.Count Then lvi.SubItems.Add("")
            Next
        Next
        ' Shown only after every system has added its column.
        MyBase.Show()
    End Sub

End Class
