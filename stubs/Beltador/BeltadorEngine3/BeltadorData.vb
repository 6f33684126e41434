' Stand-in for the maker's BeltadorEngine3 library, which can't be had: the station's table definitions and queries.

Namespace BeltadorEngine3.BeltadorData

    ''' <summary>A field of a station table (a Field row of Table.xml).</summary>
    <Serializable>
    Public Class Field
        Public Property Name As String = ""
        Public Property Display As String = ""
        Public Property DataType As String = ""
        Public Sub New()
        End Sub
        Public Sub New(row As DataRow)
            Name = CStr(row("Name"))
            Display = If(row.Table.Columns.Contains("Display") AndAlso Not IsDBNull(row("Display")), CStr(row("Display")), Name)
            If row.Table.Columns.Contains("DataType") AndAlso Not IsDBNull(row("DataType")) Then DataType = CStr(row("DataType"))
        End Sub
    End Class

    <Serializable>
    Public Class FieldCollection
        Inherits List(Of Field)
        Default Public Overloads ReadOnly Property Item(name As String) As Field
            Get
                Return Me.FirstOrDefault(Function(f) String.Equals(f.Name, name, StringComparison.OrdinalIgnoreCase))
            End Get
        End Property
    End Class

    ''' <summary>A station table (a Table entry of Table.xml).</summary>
    <Serializable>
    Public Class Table
        Public Property Name As String = ""
        Public Property DatabaseName As String = ""
        Public Property Display As String = ""
        Public Property CodeField As String = ""
        Public Property SerialField As String = ""
        Public Property ModelField As String = ""
        Public Property DateField As String = ""
        Public ReadOnly Property Fields As New FieldCollection
    End Class

    <Serializable>
    Public Class TableCollection
        Inherits List(Of Table)
        Default Public Overloads ReadOnly Property Item(name As String) As Table
            Get
                Return Me.FirstOrDefault(Function(t) String.Equals(t.Name, name, StringComparison.OrdinalIgnoreCase))
            End Get
        End Property
    End Class

    ''' <summary>A condition on a field of a station table.</summary>
    <Serializable>
    Public Class Criterion
        Public Enum CompareType
            Equal
            Between
        End Enum
        Public ReadOnly Property Field As Field
        Public ReadOnly Property Compare As CompareType
        Public ReadOnly Property Value1 As Object
        Public ReadOnly Property Value2 As Object
        Public Sub New(field As Field, compare As CompareType, value1 As Object, value2 As Object)
            Me.Field = field
            Me.Compare = compare
            Me.Value1 = value1
            Me.Value2 = value2
        End Sub
    End Class

    <Serializable>
    Public Class CriterionCollection
        Inherits List(Of Criterion)
    End Class

    ''' <summary>A difference found between a master station's recipes and another's.</summary>
    Public Class BeltadorDataMismatch
        Public Enum BeltadorDataMismatchType
            NotSet
            DataTypeMismatch
            ValueMismatch
            FieldExistsInMasterNotChild
            FieldExistsInChildNotMaster
            ModelExistsInMasterNotChild
            ModelExistsInChildNotMaster
        End Enum
        Public ReadOnly Property FieldName As String
        Public ReadOnly Property MismatchType As BeltadorDataMismatchType
        Public Sub New(fieldName As String, mismatchType As BeltadorDataMismatchType)
            Me.FieldName = fieldName
            Me.MismatchType = mismatchType
        End Sub
    End Class

    Public Class BeltadorSPC
        Public Shared ReadOnly Property Normalization As New Normalizer
    End Class

    Public Class Normalizer
        ''' <summary>The rows of a station table with its serial, date, model and completion code columns under the names
        ''' every station shares (SerialNumber, RunDate, ModelNumber, CompletionCode), whatever the table calls them.</summary>
        Public Function GetNormalizedDataTable(definition As Table, data As DataTable) As DataTable
            Dim result = data.Copy
            For Each pair In {({definition.SerialField, "SerialNumber"}), ({definition.DateField, "RunDate"}), ({definition.ModelField, "ModelNumber"}), ({definition.CodeField, "CompletionCode"})}
                If pair(0) <> "" AndAlso result.Columns.Contains(pair(0)) AndAlso Not result.Columns.Contains(pair(1)) Then result.Columns(pair(0)).ColumnName = pair(1)
            Next
            Return result
        End Function
    End Class

    Public Class modGenerateExcelReport
        ''' <summary>Writes the data set's tables as an .xlsx file, a sheet each (with MiniExcel); returns the file's path.</summary>
        Public Shared Function SingleSheetExcelDocument(ds As DataSet) As Task(Of String)
            Return Task.Run(Function()
                                Dim path = IO.Path.Combine(IO.Path.GetTempPath, Guid.NewGuid.ToString("N") & ".xlsx")
                                MiniExcelLibs.MiniExcel.SaveAs(path, ds)
                                Return path
                            End Function)
        End Function
    End Class

End Namespace
