' Stand-in for the maker's BeltadorPLC library, which can't be had.

Namespace BeltadorPLC.Transport.Modbus
    Public Class ModbusRegister
        Public ReadOnly Property Name As String
        Public ReadOnly Property Address As UShort
        Public ReadOnly Property DataType As Type
        Public Property ReadInterval As Integer
        Public Sub New(name As String, address As UShort, dataType As Type)
            Me.Name = name
            Me.Address = address
            Me.DataType = dataType
        End Sub
    End Class

    Public Class ModbusDevice
        Public ReadOnly Property Name As String
        Public ReadOnly Property Registers As New List(Of ModbusRegister)
        Public Sub New(name As Object, prefix As Object, port As String, portType As Integer, Optional slaveId As Integer = 1)
            Me.Name = CStr(name)
        End Sub
    End Class
End Namespace
