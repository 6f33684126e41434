' Stand-in for the maker's BeltadorEngine3 library, which can't be had.

Imports BeltadorEngine3.FormView

Namespace BeltadorEngine3

    ''' <summary>A named setting of the dashboard or a station. Setting Value raises ValueChanged, so its owner can keep it.</summary>
    Public Class BeltadorEnvironmentItem
        Implements BeltadorNeighborhood.IKeyed
        Private _value As Object
        Public ReadOnly Property Name As String
        Friend Event ValueChanged()
        Public Sub New(name As String, value As Object)
            Me.Name = name
            _value = value
        End Sub
        Public Property Value As Object
            Get
                Return _value
            End Get
            Set(v As Object)
                _value = v
                RaiseEvent ValueChanged()
            End Set
        End Property
        Private ReadOnly Property Key As String Implements BeltadorNeighborhood.IKeyed.Key
            Get
                Return Name
            End Get
        End Property
    End Class

    ''' <summary>A combo box entry: a text shown, a value kept.</summary>
    Public Class ComboItem
        Public ReadOnly Property Display As String
        Public ReadOnly Property Value As Object
        Public Sub New(display As String, value As Object)
            Me.Display = display
            Me.Value = value
        End Sub
        Public Overrides Function ToString() As String
            Return Display
        End Function
    End Class

    Public Class ObjectComboItem
        Inherits ComboItem
        Public Sub New(display As Object, value As Object)
            MyBase.New(CStr(display), value)
        End Sub
    End Class

    ''' <summary>Asks the user for a date range; DatesChosen fires with it on OK.</summary>
    Public Class DatePicker
        Inherits Form
        Public Event DatesChosen(sender As Object, dtStart As Date, dtStop As Date)
        Private ReadOnly dtStart As New DateTimePicker With {.Name = "dtStart", .Value = Today.AddDays(-7), .Location = New Point(10, 10), .Width = 200}
        Private ReadOnly dtStop As New DateTimePicker With {.Name = "dtStop", .Value = Today, .Location = New Point(10, 40), .Width = 200}
        Public Sub New()
            Text = "Choose Dates"
            ClientSize = New Size(220, 110)
            Dim ok As New Button With {.Text = "OK", .Name = "ok", .Location = New Point(10, 75), .DialogResult = DialogResult.OK}
            AddHandler ok.Click, Sub() RaiseEvent DatesChosen(Me, dtStart.Value.Date, dtStop.Value.Date.AddDays(1).AddTicks(-1))
            Controls.AddRange({dtStart, dtStop, ok})
            AcceptButton = ok
        End Sub
    End Class

    ''' <summary>The engine log of a station: where its log files are.</summary>
    Public Class Log
        Private Shared ReadOnly instance As New Log
        Public Property LogPath As String
        Public Shared Function GetInstance() As Log
            Return instance
        End Function
    End Class

    ''' <summary>Shows a station's log files.</summary>
    Public Class LogForm
        Inherits Form
        Public Property SerialNumber As String
        Public Sub New()
            Text = "Engine Log"
        End Sub
        Public Sub SetAddress(address As String)
        End Sub
        Public Sub DisplayForm(log As Log)
            Show()
        End Sub
        ''' <summary>Shows the log files named (local copies of the station's).</summary>
        Public Sub LoadLogFiles(sender As Object, files As String())
            Controls.Clear()
            ShowText(Me, String.Join(vbCrLf, files.Where(Function(f) f IsNot Nothing AndAlso File.Exists(f)).Select(Function(f) File.ReadAllText(f))))
        End Sub
    End Class

End Namespace

Namespace BeltadorEngine3.Controls
    Public Class AutoFillTextBox
        ''' <summary>The tags that the administration forms' text boxes offer.</summary>
        Public Shared Property BeltadorTags As Components.Tags.TagList
    End Class
End Namespace

Namespace BeltadorEngine3.Components.Tags

    <Serializable>
    Public Class Tag
        Public Property Name As String
        Public Property GroupName As String
        Public Property [Alias] As String
        Public Property Value As Object
        Public ReadOnly Property FullName As String
            Get
                Return GroupName & "." & Name
            End Get
        End Property
    End Class

    <Serializable>
    Public Class TagGroup
        Public Property GroupName As String
        Public ReadOnly Property Tags As New List(Of Tag)
    End Class

    <Serializable>
    Public Class TagList
        Public ReadOnly Property TagGroups As New List(Of TagGroup)
        ''' <summary>The tag of that full name (Group.Name), or Nothing.</summary>
        Public Function Tag(fullName As String) As Tag
            Return TagGroups.SelectMany(Function(g) g.Tags).FirstOrDefault(Function(t) String.Equals(t.FullName, fullName, StringComparison.OrdinalIgnoreCase))
        End Function
    End Class

End Namespace
