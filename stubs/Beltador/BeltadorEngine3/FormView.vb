' Stand-in for the maker's libraries, which can't be had: how the stand-in forms show what they are handed.

Namespace BeltadorEngine3

    Friend Module FormView

        ''' <summary>Shows every table of the data sets in a tab of the form, one grid a table. The grids offer no new row: Mono's grid
        ''' fails to take a row the user adds.</summary>
        Sub ShowDataSets(form As Form, ParamArray sets As DataSet())
            Dim tabs As New TabControl With {.Dock = DockStyle.Fill, .Name = "tabs"}
            For Each ds In sets.Where(Function(d) d IsNot Nothing)
                For Each t As DataTable In ds.Tables
                    Dim page As New TabPage(t.TableName)
                    page.Controls.Add(New DataGridView With {.Dock = DockStyle.Fill, .DataSource = t, .Name = t.TableName, .AllowUserToAddRows = False})
                    tabs.TabPages.Add(page)
                Next
            Next
            form.Controls.Add(tabs)
        End Sub

        ''' <summary>Ends the edit under way in each grid of the form, so that its table holds what the user typed.</summary>
        Sub EndEdits(form As Control)
            For Each c As Control In form.Controls
                Dim grid = TryCast(c, DataGridView)
                If grid IsNot Nothing Then
                    grid.EndEdit()
                    grid.BindingContext(grid.DataSource).EndCurrentEdit()
                End If
                EndEdits(c)
            Next
        End Sub

        ''' <summary>Shows a text in the form, read-only.</summary>
        Sub ShowText(form As Form, text As String)
            form.Controls.Add(New TextBox With {.Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Both, .Dock = DockStyle.Fill, .Text = text, .Name = "text"})
        End Sub
    End Module

End Namespace
