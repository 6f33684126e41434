' Stand-in for the maker's BeltadorCycle library, which can't be had.

Namespace BeltadorCycle
    ''' <summary>A recipe of a station: its RECIPE row (made with its fields too).</summary>
    Public Class Recipe
        Public ReadOnly Property Row As DataRow
        Public Sub New(row As DataRow, fields As DataRow())
            Me.Row = row
        End Sub
        Public ReadOnly Property Name As String
            Get
                Return CStr(Row("Name"))
            End Get
        End Property
    End Class

    Public Class RecipeCollection
        Inherits List(Of Recipe)
    End Class
End Namespace
