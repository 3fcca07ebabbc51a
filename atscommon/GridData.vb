''' <summary>
''' The event list: one ALARMS row per event or action shown in the grid.
''' </summary>
Public Class GridData
    Inherits DataSet

    ''' <summary>
    ''' DataSetName only names the set, e.g. as the root element when it is written as XML; the
    ''' single ALARMS table is created here, so a GridData always holds it.
    ''' </summary>
    Public Sub New()
        DataSetName = "GridData"
        Tables.Add(New ALARMSDataTable)
    End Sub

    Public ReadOnly Property ALARMS As ALARMSDataTable
        Get
            ' The table is looked up by name on each call; "ALARMS" must equal the name
            ' ALARMSDataTable passes to AutoDataTable, otherwise Tables gives Nothing and so does
            ' this property.
            Return CType(Tables("ALARMS"), ALARMSDataTable)
        End Get
    End Property

    Public Class ALARMSDataTable
        Inherits AutoDataTable(Of ALARMSRow)

        Public Sub New()
            ' Name and default come in pairs, and the default's runtime type fixes the column
            ' type: 0L makes id Int64 to match the Long property, 0 makes Int32, Date.MinValue a
            ' DateTime and "" a String column. The pairs' order is the column order, so
            ' ItemArray(0) is id and ItemArray(18) is accept.
            MyBase.New("ALARMS", "id", 0L, "status", 0, "starttime", Date.MinValue, "stoptime", Date.MinValue, "user", "", "device", "", "source", "", "data", "", "message", "", "contextbaseid", 0, "eventsourceid", 0, "eventid", "", "streamid", 0, "imageid", "", "name1", "", "name2", "", "name3", "", "systemid", 0, "accept", "")
        End Sub

        Public Function NewALARMSRow() As ALARMSRow
            ' NewRow creates the row through NewRowFromBuilder below, which is why this cast
            ' cannot fail; the row starts with the defaults above and is not in Rows until
            ' AddALARMSRow.
            Return CType(NewRow(), ALARMSRow)
        End Function

        Public Sub AddALARMSRow(ByVal row As ALARMSRow)
            Rows.Add(row)
        End Sub

        Public Sub RemoveALARMSRow(ByVal row As ALARMSRow)
            ' Rows.Remove takes the row out at once, unlike Delete, so it leaves no Deleted row
            ' for AcceptChanges or RejectChanges to act on.
            Rows.Remove(row)
        End Sub

        Protected Overrides Function NewRowFromBuilder(ByVal builder As DataRowBuilder) As DataRow
            ' Makes every row this table builds an ALARMSRow; the casts in NewALARMSRow and Item
            ' and the array copy in Select depend on it.
            Return New ALARMSRow(builder)
        End Function
    End Class

    Public Class ALARMSRow
        Inherits DataRow

        ''' <summary>
        ''' Friend, so code outside the assembly gets rows only from NewALARMSRow.
        ''' </summary>
        Friend Sub New(ByVal builder As DataRowBuilder)
            MyBase.New(builder)
        End Sub

        Public Property id As Long
            Get
                ' GetValue replaces DBNull with the column default before the cast, so id reads 0
                ' rather than throwing when the cell was cleared.
                Return GetValue(Of Long)("id")
            End Get
            Set(ByVal value As Long)
                ' The name must match a column from the constructor; an unknown name throws
                ' ArgumentException when accessed.
                Me("id") = value
            End Set
        End Property

        Public Property status As Integer
            Get
                Return GetValue(Of Integer)("status")
            End Get
            Set(ByVal value As Integer)
                Me("status") = value
            End Set
        End Property

        Public Property starttime As Date
            Get
                Return GetValue(Of Date)("starttime")
            End Get
            Set(ByVal value As Date)
                Me("starttime") = value
            End Set
        End Property

        Public Property stoptime As Date
            Get
                ' A row whose stop was never set reads Date.MinValue, which is also what Nothing
                ' means for a Date in Visual Basic, so stoptime = Nothing tests the same thing.
                Return GetValue(Of Date)("stoptime")
            End Get
            Set(ByVal value As Date)
                Me("stoptime") = value
            End Set
        End Property

        Public Property user As String
            Get
                Return GetValue(Of String)("user")
            End Get
            Set(ByVal value As String)
                ' Per GetValue, assigning Nothing leaves DBNull in the cell, and the getter then
                ' reads "" from the column default.
                Me("user") = value
            End Set
        End Property

        Public Property device As String
            Get
                Return GetValue(Of String)("device")
            End Get
            Set(ByVal value As String)
                Me("device") = value
            End Set
        End Property

        Public Property source As String
            Get
                Return GetValue(Of String)("source")
            End Get
            Set(ByVal value As String)
                Me("source") = value
            End Set
        End Property

        Public Property data As String
            Get
                Return GetValue(Of String)("data")
            End Get
            Set(ByVal value As String)
                Me("data") = value
            End Set
        End Property

        Public Property message As String
            Get
                Return GetValue(Of String)("message")
            End Get
            Set(ByVal value As String)
                Me("message") = value
            End Set
        End Property

        Public Property contextbaseid As Integer
            Get
                Return GetValue(Of Integer)("contextbaseid")
            End Get
            Set(ByVal value As Integer)
                Me("contextbaseid") = value
            End Set
        End Property

        Public Property eventsourceid As Integer
            Get
                Return GetValue(Of Integer)("eventsourceid")
            End Get
            Set(ByVal value As Integer)
                Me("eventsourceid") = value
            End Set
        End Property

        Public Property eventid As String
            Get
                Return GetValue(Of String)("eventid")
            End Get
            Set(ByVal value As String)
                Me("eventid") = value
            End Set
        End Property

        Public Property streamid As Integer
            Get
                Return GetValue(Of Integer)("streamid")
            End Get
            Set(ByVal value As Integer)
                Me("streamid") = value
            End Set
        End Property

        Public Property imageid As String
            Get
                Return GetValue(Of String)("imageid")
            End Get
            Set(ByVal value As String)
                Me("imageid") = value
            End Set
        End Property

        Public Property name1 As String
            Get
                Return GetValue(Of String)("name1")
            End Get
            Set(ByVal value As String)
                Me("name1") = value
            End Set
        End Property

        Public Property name2 As String
            Get
                Return GetValue(Of String)("name2")
            End Get
            Set(ByVal value As String)
                Me("name2") = value
            End Set
        End Property

        Public Property name3 As String
            Get
                Return GetValue(Of String)("name3")
            End Get
            Set(ByVal value As String)
                Me("name3") = value
            End Set
        End Property

        Public Property systemid As Integer
            Get
                Return GetValue(Of Integer)("systemid")
            End Get
            Set(ByVal value As Integer)
                Me("systemid") = value
            End Set
        End Property

        Public Property accept As String
            Get
                Return GetValue(Of String)("accept")
            End Get
            Set(ByVal value As String)
                Me("accept") = value
            End Set
        End Property
    End Class
End Class
