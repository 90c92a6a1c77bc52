' Stand-in for ADO (ADODB), a COM library that can't be had here: the members that the add-on calls,
' over System.Data.Odbc. "?" placeholders go to ODBC as they are, the parameters in their order.
Imports System.Data.Odbc

Namespace ADODB

    Public Enum DataTypeEnum
        adVarWChar = 202
    End Enum

    Public Enum ParameterDirectionEnum
        adParamInput = 1
    End Enum

    Public Class Connection
        Friend oConnection As OdbcConnection

        Public Sub Open(ByVal ConnectionString As String)
            oConnection = New OdbcConnection(ConnectionString)
            oConnection.Open()
        End Sub
    End Class

    Public Class Parameter
        Public Property Name As String
        Public Property Type As DataTypeEnum
        Public Property Direction As ParameterDirectionEnum
        Public Property Size As Integer
        Public Property Value As Object
    End Class

    Public Class Parameters
        Inherits List(Of Parameter)

        Public Sub Append(ByVal [Object] As Parameter)
            Add([Object])
        End Sub
    End Class

    Public Class Command
        Public Property ActiveConnection As Connection
        Public Property CommandText As String
        Public ReadOnly Property Parameters As New Parameters

        Public Function CreateParameter(ByVal Name As String, ByVal Type As DataTypeEnum, ByVal Direction As ParameterDirectionEnum, ByVal Size As Integer, ByVal Value As Object) As Parameter
            Return New Parameter With {.Name = Name, .Type = Type, .Direction = Direction, .Size = Size, .Value = Value}
        End Function

        ''' <summary>Runs the command; its rows, if any, come back as a recordset on the first row.</summary>
        Public Function Execute() As Recordset
            Using oCommand As New OdbcCommand(CommandText, ActiveConnection.oConnection)
                For Each oParameter As Parameter In Parameters
                    ' Every parameter goes to ODBC as NVarChar of its Size, whatever its Type, and
                    ' its Direction is not used; ADO binds each parameter by its declared type and
                    ' direction.
                    oCommand.Parameters.Add(oParameter.Name, OdbcType.NVarChar, oParameter.Size).Value = oParameter.Value
                Next
                Using oReader As OdbcDataReader = oCommand.ExecuteReader()
                    Return New Recordset(oReader)
                End Using
            End Using
        End Function
    End Class

    Public Class Recordset
        Friend ReadOnly Names As New List(Of String)
        Friend ReadOnly Rows As New List(Of Object())
        Friend Position As Integer
        Public ReadOnly Property Fields As Fields

        Friend Sub New(ByVal oReader As OdbcDataReader)
            For i As Integer = 0 To oReader.FieldCount - 1
                Names.Add(oReader.GetName(i))
            Next
            Do While oReader.Read()
                Dim oValues(oReader.FieldCount - 1) As Object
                oReader.GetValues(oValues)
                Rows.Add(oValues)
            Loop
            Fields = New Fields(Me)
        End Sub

        Public ReadOnly Property EOF As Boolean
            Get
                Return Position >= Rows.Count
            End Get
        End Property

        Public Sub MoveNext()
            ' MoveNext at EOF just moves further here, unlike ADO, which raises an error when EOF
            ' is already True.
            Position += 1
        End Sub

        ''' <summary>Releases the rows: the recordset is empty afterwards.</summary>
        Public Sub Close()
            ' A closed recordset stays usable here, empty and at EOF; ADO raises an error on any
            ' use of a closed recordset.
            Rows.Clear()
        End Sub
    End Class

    Public Class Fields
        Private ReadOnly oRecordset As Recordset

        Friend Sub New(ByVal oRecordset As Recordset)
            Me.oRecordset = oRecordset
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return oRecordset.Names.Count
            End Get
        End Property

        ''' <summary>A field of the current row, by name or 0-based index.</summary>
        Public Function Item(ByVal Index As Object) As Field
            Dim iIndex As Integer = If(TypeOf Index Is String, oRecordset.Names.IndexOf(Index), Index)
            If iIndex = -1 Then Throw New IndexOutOfRangeException("Field " & Index & " not found")
            Return New Field(oRecordset, iIndex)
        End Function
    End Class

    Public Class Field
        Private ReadOnly oRecordset As Recordset
        Private ReadOnly iIndex As Integer

        Friend Sub New(ByVal oRecordset As Recordset, ByVal iIndex As Integer)
            Me.oRecordset = oRecordset
            Me.iIndex = iIndex
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return oRecordset.Names(iIndex)
            End Get
        End Property

        Public ReadOnly Property Value As Object
            Get
                If oRecordset.EOF Then Throw New InvalidOperationException("Either BOF or EOF is True")
                Return oRecordset.Rows(oRecordset.Position)(iIndex)
            End Get
        End Property
    End Class

End Namespace
