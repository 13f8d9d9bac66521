' A stand-in for the ADO COM library (ADODB) that hands the SQL on to MariaDB through
' MySqlConnector. Written from its callers, not from any published ADODB source.

Public Enum CursorLocationEnum
    adUseClient = 3
End Enum

Public Enum CursorTypeEnum
    adOpenStatic = 3
End Enum

Public Enum LockTypeEnum
    adLockPessimistic = 2
End Enum

Public Enum ObjectStateEnum
    adStateClosed = 0
    adStateOpen = 1
End Enum

Public Enum DataTypeEnum
    adVarWChar = 202
End Enum

Public Enum ParameterDirectionEnum
    adParamInput = 1
End Enum

Public Class Connection
    Public Property CursorLocation As CursorLocationEnum
    ''' <summary>
    ''' ConnectionTimeout and CommandTimeout are stored but never passed to the MySqlConnection or
    ''' its commands; in ADO they set how many seconds to wait.
    ''' </summary>
    Public Property ConnectionTimeout As Integer
    Public Property CommandTimeout As Integer
    Friend Db As MySqlConnection

    ' Data Source is ignored: the server comes from ADODB_DATA_SOURCE ("host" or "host,port").
    Public Sub Open(ConnectionString As String)
        Dim b As New MySqlConnectionStringBuilder()
        For Each pair In ConnectionString.Split(";"c)
            Dim i = pair.IndexOf("="c)
            If i < 0 Then Continue For
            Dim v = pair.Substring(i + 1).Trim().Trim("'"c)
            Select Case pair.Substring(0, i).Trim().ToLower()
                Case "initial catalog" : b.Database = v
                Case "user id" : b.UserID = v
                Case "password" : b.Password = v
            End Select
        Next
        Dim ds = If(Environment.GetEnvironmentVariable("ADODB_DATA_SOURCE"), "127.0.0.1").Split(","c)
        b.Server = ds(0)
        b.Port = If(ds.Length > 1, CUInt(ds(1)), 3306UI)
        Db = New MySqlConnection(b.ConnectionString)
        Db.Open()
    End Sub

    Public Sub Close()
        Db.Close()
    End Sub
End Class

Public Class Parameter
    Public Property Value As Object
End Class

Public Class Parameters
    Friend Items As New List(Of Parameter)

    Public Sub Append(Item As Parameter)
        Items.Add(Item)
    End Sub
End Class

Public Class Command
    Public Property ActiveConnection As Connection
    Public Property CommandText As String
    Public ReadOnly Property Parameters As New Parameters

    ''' <summary>
    ''' Name, Type, Direction and Size are dropped and only Value is kept, so parameters bind by
    ''' position only; an ADO Parameter keeps them all.
    ''' </summary>
    Public Function CreateParameter(Name As String, Type As DataTypeEnum, Direction As ParameterDirectionEnum, Size As Integer, Value As Object) As Parameter
        Return New Parameter With {.Value = Value}
    End Function
End Class

Public Class Field
    Friend Name As String
    Friend Original As Object
    Friend Changed As Boolean
    Private Current As Object

    Public Property Value As Object
        Get
            Return Current
        End Get
        Set(v As Object)
            Current = v
            Changed = True
        End Set
    End Property

    Friend Sub Load(v As Object)
        Original = v
        Current = v
        Changed = False
    End Sub
End Class

Public Class Fields
    Friend Items As New List(Of Field)

    Default Public ReadOnly Property Item(Name As String) As Field
        Get
            ' A name that no field has gives Nothing here, where ADO raises an error.
            Return Items.Find(Function(f) String.Equals(f.Name, Name, StringComparison.OrdinalIgnoreCase))
        End Get
    End Property
End Class

' A static client cursor on the first row: the result is read at Open.
Public Class Recordset
    Private Conn As Connection
    Private Table As String
    Private HasRow As Boolean
    Private IsNew As Boolean
    Public ReadOnly Property Fields As New Fields

    Public ReadOnly Property State As ObjectStateEnum
        Get
            Return If(Conn Is Nothing, ObjectStateEnum.adStateClosed, ObjectStateEnum.adStateOpen)
        End Get
    End Property

    Public ReadOnly Property EOF As Boolean
        Get
            Return Not HasRow
        End Get
    End Property

    ''' <summary>
    ''' CursorType, LockType and Options are ignored; ADO uses them to choose the cursor and
    ''' locking.
    ''' </summary>
    Public Sub Open(Source As Object, Optional ActiveConnection As Connection = Nothing, Optional CursorType As CursorTypeEnum = CursorTypeEnum.adOpenStatic, Optional LockType As LockTypeEnum = LockTypeEnum.adLockPessimistic, Optional Options As Integer = -1)
        Dim cmd = TryCast(Source, Command)
        Dim q As New MySqlCommand()
        If cmd Is Nothing Then
            Conn = ActiveConnection
            q.CommandText = Source
        Else
            Conn = cmd.ActiveConnection
            q.CommandText = cmd.CommandText
            For Each p In cmd.Parameters.Items
                q.Parameters.Add(New MySqlParameter With {.Value = p.Value})
            Next
        End If
        q.Connection = Conn.Db
        q.CommandText = Regex.Replace(q.CommandText, "^(\s*select\s+)top\s+(\d+)\s(.*)$", "$1$3 LIMIT $2", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        Using r = q.ExecuteReader()
            Table = r.GetSchemaTable().Rows(0)("BaseTableName")
            HasRow = r.Read()
            For i = 0 To r.FieldCount - 1
                Dim f As New Field With {.Name = r.GetName(i)}
                f.Load(If(HasRow, r.GetValue(i), Nothing))
                Fields.Items.Add(f)
            Next
        End Using
    End Sub

    Public Sub AddNew()
        For Each f In Fields.Items
            f.Load(Nothing)
        Next
        HasRow = True
        IsNew = True
    End Sub

    ' Inserts the new row with the fields that were set, or changes the read row where every
    ' column still holds its original value.
    Public Sub Update()
        Dim q As New MySqlCommand("", Conn.Db)
        Dim cols = Fields.Items.Where(Function(f) f.Changed).ToList()
        For Each f In cols
            q.Parameters.Add(New MySqlParameter With {.Value = f.Value})
        Next
        If IsNew Then
            q.CommandText = "INSERT INTO `" & Table & "` (" & String.Join(", ", cols.Select(Function(f) "`" & f.Name & "`")) &
                ") VALUES (" & String.Join(", ", cols.Select(Function(f) "?")) & ")"
        Else
            For Each f In Fields.Items
                q.Parameters.Add(New MySqlParameter With {.Value = f.Original})
            Next
            q.CommandText = "UPDATE `" & Table & "` SET " & String.Join(", ", cols.Select(Function(f) "`" & f.Name & "` = ?")) &
                " WHERE " & String.Join(" AND ", Fields.Items.Select(Function(f) "`" & f.Name & "` = ?")) & " LIMIT 1"
        End If
        q.ExecuteNonQuery()
        For Each f In Fields.Items
            f.Load(f.Value)
        Next
        IsNew = False
    End Sub

    Public Sub Close()
        Conn = Nothing
        Fields.Items.Clear()
        HasRow = False
        IsNew = False
    End Sub
End Class
