' Stand-in for ADO (ADODB), a Windows COM library that Mono can't create. It holds only the members
' that Focus Submitter calls (modSql.ConvertToRecordset and its callers) and keeps the rows in memory.
Namespace ADODB

    Public Enum CursorLocationEnum
        adUseClient = 3
    End Enum

    Public Enum CursorTypeEnum
        adOpenStatic = 3
    End Enum

    Public Enum LockTypeEnum
        adLockOptimistic = 3
    End Enum

    Public Enum FieldAttributeEnum
        adFldUnspecified = -1
        adFldIsNullable = 32
    End Enum

    Public Enum DataTypeEnum
        adTinyInt = 16
        adSmallInt = 2
        adInteger = 3
        adBigInt = 20
        adUnsignedTinyInt = 17
        adUnsignedSmallInt = 18
        adUnsignedInt = 19
        adUnsignedBigInt = 21
        adSingle = 4
        adDouble = 5
        adCurrency = 6
        adBoolean = 11
        adDate = 7
        adChar = 129
        adVarChar = 200
    End Enum

    Public Class Field
        Private ReadOnly owner As Recordset
        Friend ReadOnly Index As Integer
        Friend ReadOnly Name As String

        Friend Sub New(owner As Recordset, index As Integer, name As String)
            Me.owner = owner
            Me.Index = index
            Me.Name = name
        End Sub

        ' The value in the current row.
        Public Property Value As Object
            Get
                Return owner.CurrentRow()(index)
            End Get
            Set(value As Object)
                owner.CurrentRow()(index) = value
            End Set
        End Property
    End Class

    Public Class Fields
        Private ReadOnly owner As Recordset
        Private ReadOnly list As New List(Of Field)

        Friend Sub New(owner As Recordset)
            Me.owner = owner
        End Sub

        Public Sub Append(name As String, type As DataTypeEnum, definedSize As Integer, attrib As FieldAttributeEnum, fieldValue As Object)
            list.Add(New Field(owner, list.Count, name))
        End Sub

        Friend ReadOnly Property Count As Integer
            Get
                Return list.Count
            End Get
        End Property

        ' By position, or by name without regard to case.
        Default Public ReadOnly Property Item(index As Object) As Field
            Get
                If TypeOf index Is String Then
                    Dim found = list.Find(Function(f) String.Equals(f.Name, CStr(index), StringComparison.OrdinalIgnoreCase))
                    If found Is Nothing Then Throw New IndexOutOfRangeException("Item cannot be found: " & CStr(index))
                    Return found
                End If
                Return list(CInt(index))
            End Get
        End Property
    End Class

    Public Class Recordset
        Private ReadOnly rows As New List(Of Object())
        Private visible As New List(Of Object())
        Private position As Integer
        Private filterText As String = ""

        Public Sub New()
            Fields = New Fields(Me)
        End Sub

        Public ReadOnly Property Fields As Fields
        Public Property CursorLocation As CursorLocationEnum

        Public Sub Open(source As Object, activeConnection As Object, cursorType As CursorTypeEnum, lockType As LockTypeEnum, options As Integer)
            position = 0
        End Sub

        Public Sub AddNew(fieldList As Object, values As Object)
            Dim row(Fields.Count - 1) As Object
            rows.Add(row)
            visible.Add(row)
            position = visible.Count - 1
        End Sub

        Public ReadOnly Property EOF As Boolean
            Get
                Return position >= visible.Count
            End Get
        End Property

        Public Sub MoveFirst()
            position = 0
        End Sub

        Public Sub MoveNext()
            If Not EOF Then position += 1
        End Sub

        Friend Function CurrentRow() As Object()
            If EOF Then Throw New InvalidOperationException("Either BOF or EOF is True, or the current record has been deleted.")
            Return visible(position)
        End Function

        ' "Field=value" keeps the rows whose field equals the value (quotes around it optional);
        ' an empty filter shows every row. The cursor goes to the first row shown.
        Public Property Filter As Object
            Get
                Return filterText
            End Get
            Set(value As Object)
                filterText = CStr(value)
                If filterText.Trim() = "" Then
                    visible = New List(Of Object())(rows)
                Else
                    Dim parts = filterText.Split({"="c}, 2)
                    Dim column = Fields(parts(0).Trim()).Index
                    Dim wanted = parts(1).Trim().Trim("'"c)
                    visible = rows.FindAll(Function(r) String.Equals(Convert.ToString(r(column)), wanted, StringComparison.OrdinalIgnoreCase))
                End If
                position = 0
            End Set
        End Property
    End Class
End Namespace
