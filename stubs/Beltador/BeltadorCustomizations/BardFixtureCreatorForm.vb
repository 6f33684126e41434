' Stand-in for the maker's BeltadorCustomizations library, which can't be had.
Imports BeltadorEngine3

Namespace BeltadorCustomizations.Bard_Fixture_Creator
    Public Class BardFixtureCreatorForm
        Inherits Form
        ''' <summary>Loads the station's recipes (Recipe.xml), which fixtures are made for.</summary>
        Public Sub New(configurationPath As String)
            Text = "Fixture Creator"
            Dim recipes As New DataSet
            recipes.ReadBeltadorEngineXML(configurationPath & "Recipe.xml")
            BeltadorEngine3.FormView.ShowDataSets(Me, recipes)
        End Sub
    End Class
End Namespace
