' Stand-in for the maker's BeltadorCustomizations library, which can't be had.

Namespace BeltadorCustomizations.Bard_Fixture_Creator
    Public Class BardFixtureCreatorForm
        Inherits Form
        Public Sub New(configurationPath As String)
            Text = "Fixture Creator"
        End Sub
    End Class
End Namespace
