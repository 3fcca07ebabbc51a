''' <summary>
''' Base of the typed tables. Columns are given as name and default value pairs; the default's
''' type is the column's type, so row properties never meet DBNull. Select returns typed rows.
''' </summary>
Public MustInherit Class AutoDataTable(Of TRow As DataRow)
    Inherits TypedTableBase(Of TRow)

    Protected Sub New(ByVal name As String, ByVal ParamArray columndefaults() As Object)
        TableName = name
        For i As Integer = 0 To columndefaults.Length - 1 Step 2
            Columns.Add(CStr(columndefaults(i)), columndefaults(i + 1).GetType).DefaultValue = columndefaults(i + 1)
        Next
    End Sub

    Public ReadOnly Property Count As Integer
        Get
            Return Rows.Count
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal index As Integer) As TRow
        Get
            Return CType(Rows(index), TRow)
        End Get
    End Property

    Public Shadows Function [Select]() As TRow()
        Return torows(MyBase.Select())
    End Function

    Public Shadows Function [Select](ByVal filter As String) As TRow()
        Return torows(MyBase.Select(filter))
    End Function

    Public Shadows Function [Select](ByVal filter As String, ByVal sort As String) As TRow()
        Return torows(MyBase.Select(filter, sort))
    End Function

    Protected Overrides Function GetRowType() As Type
        Return GetType(TRow)
    End Function

    Private Shared Function torows(ByVal found() As DataRow) As TRow()
        Dim rows(found.Length - 1) As TRow
        Array.Copy(found, rows, found.Length)
        Return rows
    End Function
End Class

Friend Module AutoDataRow
    ''' <summary>
    ''' The value of a column, or its default where the row holds DBNull (e.g. after Nothing was
    ''' assigned).
    ''' </summary>
    <Runtime.CompilerServices.Extension>
    Friend Function GetValue(Of T)(ByVal row As DataRow, ByVal column As String) As T
        Dim value As Object = row(column)
        If value Is DBNull.Value Then value = row.Table.Columns(column).DefaultValue
        Return CType(value, T)
    End Function
End Module
