' Stand-in for the maker's BeltadorNeighborhood library, which can't be had.

Namespace BeltadorNeighborhood

    Public Enum ResponseCodes
        Completed = 1
    End Enum

    ''' <summary>A production process: an ordered step made of the systems that run it.</summary>
    Public Class Process
        Implements IKeyed
        Public Property Name As String
        Public Property Position As Integer
        Public Property GUID As String = System.Guid.NewGuid.ToString
        Public ReadOnly Property ProcessSystems As New NotifiableCollection(Of ProcessSystem)
        Public Sub New(name As String, position As Integer)
            Me.Name = name
            Me.Position = position
        End Sub
        Private ReadOnly Property Key As String Implements IKeyed.Key
            Get
                Return GUID
            End Get
        End Property
    End Class

    ''' <summary>A system's part in a process: where its recipes and its output are kept.</summary>
    Public Class ProcessSystem
        Implements IKeyed
        Public Property GUID As String
        Public Property RecipeTable As String
        Public Property RecipeModelField As String
        Public Property OutputTable As String
        Public Sub New(recipeTable As String, recipeModelField As String, outputTable As String, guid As String)
            Me.GUID = guid
            Me.RecipeTable = recipeTable
            Me.RecipeModelField = recipeModelField
            Me.OutputTable = outputTable
        End Sub
        Private ReadOnly Property Key As String Implements IKeyed.Key
            Get
                Return GUID
            End Get
        End Property
    End Class

    ''' <summary>Stations whose recipes should agree, one of them the master; a change is told through Changed.</summary>
    Public Class RecipeGroup
        Implements IKeyed, IChanging
        Private _name, _masterSystem As String
        Friend Event Changed() Implements IChanging.Changed
        Public ReadOnly Property Members As New NotifiableCollection(Of RecipeGroupMember)
        Public Sub New(name As String)
            _name = name
            Members.OnAnyChange(Sub() RaiseEvent Changed())
        End Sub
        Public Property Name As String
            Get
                Return _name
            End Get
            Set(value As String)
                _name = value
                RaiseEvent Changed()
            End Set
        End Property
        Public Property MasterSystem As String
            Get
                Return _masterSystem
            End Get
            Set(value As String)
                _masterSystem = value
                RaiseEvent Changed()
            End Set
        End Property
        Private ReadOnly Property Key As String Implements IKeyed.Key
            Get
                Return Name
            End Get
        End Property
    End Class

    Public Class RecipeGroupMember
        Implements IKeyed
        Public ReadOnly Property SystemGUID As String
        Public ReadOnly Property ProcessGUID As String
        Public Sub New(systemGUID As String, processGUID As String)
            Me.SystemGUID = systemGUID
            Me.ProcessGUID = processGUID
        End Sub
        Private ReadOnly Property Key As String Implements IKeyed.Key
            Get
                Return SystemGUID
            End Get
        End Property
    End Class

    ''' <summary>A recipe field (or a MIN/MAX pair) that an output field is checked against; a change is told through Changed.</summary>
    Public Class RecipeToOutputField
        Implements IChanging
        Private _maxRecipeField, _minRecipeField, _outputField As String
        Friend Event Changed() Implements IChanging.Changed
        Public ReadOnly Property Type As String
        Public ReadOnly Property RecipeTable As String
        Public ReadOnly Property OutputTable As String
        Public Sub New(type As String, maxRecipeField As String, minRecipeField As String, recipeTable As String, outputField As String, outputTable As String)
            Me.Type = type
            _maxRecipeField = maxRecipeField
            _minRecipeField = minRecipeField
            Me.RecipeTable = recipeTable
            _outputField = outputField
            Me.OutputTable = outputTable
        End Sub
        Public Property MaxRecipeField As String
            Get
                Return _maxRecipeField
            End Get
            Set(value As String)
                _maxRecipeField = value
                RaiseEvent Changed()
            End Set
        End Property
        Public Property MinRecipeField As String
            Get
                Return _minRecipeField
            End Get
            Set(value As String)
                _minRecipeField = value
                RaiseEvent Changed()
            End Set
        End Property
        Public Property OutputField As String
            Get
                Return _outputField
            End Get
            Set(value As String)
                _outputField = value
                RaiseEvent Changed()
            End Set
        End Property
    End Class

    ''' <summary>The recipe-to-output mappings of one system; a change to them is told through Changed.</summary>
    Public Class RecipeToOutputMappingSystem
        Implements IKeyed, IChanging
        Friend Event Changed() Implements IChanging.Changed
        Public ReadOnly Property SystemGUID As String
        Public ReadOnly Property Fields As New NotifiableCollection(Of RecipeToOutputField)
        Public Sub New(systemGUID As String)
            Me.SystemGUID = systemGUID
            Fields.OnAnyChange(Sub() RaiseEvent Changed())
        End Sub
        Private ReadOnly Property Key As String Implements IKeyed.Key
            Get
                Return SystemGUID
            End Get
        End Property
    End Class

    ''' <summary>A production line and its shifts; a change is told through Changed, so the neighbourhood keeps it.</summary>
    Public Class Line
        Implements IChanging
        Private _name As String
        Friend Event Changed() Implements IChanging.Changed
        Public ReadOnly Property Shifts As New NotifiableCollection(Of Shift)
        Public Sub New(name As String)
            _name = name
            Shifts.OnAnyChange(Sub() RaiseEvent Changed())
        End Sub
        Public Property Name As String
            Get
                Return _name
            End Get
            Set(value As String)
                _name = value
                RaiseEvent Changed()
            End Set
        End Property
    End Class

    Public Class Shift
        Implements IChanging
        Private _name, _startTime, _endTime As String
        Friend Event Changed() Implements IChanging.Changed
        Public Sub New(name As String, startTime As String, endTime As String)
            _name = name
            _startTime = startTime
            _endTime = endTime
        End Sub
        Public Property Name As String
            Get
                Return _name
            End Get
            Set(value As String)
                _name = value
                RaiseEvent Changed()
            End Set
        End Property
        Public Property StartTime As String
            Get
                Return _startTime
            End Get
            Set(value As String)
                _startTime = value
                RaiseEvent Changed()
            End Set
        End Property
        Public Property EndTime As String
            Get
                Return _endTime
            End Get
            Set(value As String)
                _endTime = value
                RaiseEvent Changed()
            End Set
        End Property
    End Class

End Namespace
