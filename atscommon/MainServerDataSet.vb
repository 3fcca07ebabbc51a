''' <summary>
''' One recording server: its devices, event sources, per-camera restrictions and presets.
''' </summary>
Public Class MainServerDataSet
    Inherits DataSet

    ''' <summary>
    ''' The four typed tables are created and added here, so each accessor below finds its table as
    ''' soon as the data set exists; the order of the Add calls fixes their order in Tables.
    ''' </summary>
    Public Sub New()
        DataSetName = "MainServerDataSet"
        ' The accessors look tables up by name, so the name each table constructor passes to its
        ' base must stay equal to the string used in the matching property.
        Tables.Add(New DEVICESDataTable)
        Tables.Add(New EVENTSOURCESDataTable)
        Tables.Add(New RESTRICTIONSDataTable)
        Tables.Add(New PRESETSDataTable)
    End Sub

    Public ReadOnly Property DEVICES As DEVICESDataTable
        Get
            ' Tables(name) returns Nothing for a name it does not hold rather than throwing, and
            ' CType of Nothing is Nothing, so a mismatched table name shows up only as a null
            ' reference at the caller.
            Return CType(Tables("DEVICES"), DEVICESDataTable)
        End Get
    End Property

    Public ReadOnly Property EVENTSOURCES As EVENTSOURCESDataTable
        Get
            Return CType(Tables("EVENTSOURCES"), EVENTSOURCESDataTable)
        End Get
    End Property

    Public ReadOnly Property RESTRICTIONS As RESTRICTIONSDataTable
        Get
            Return CType(Tables("RESTRICTIONS"), RESTRICTIONSDataTable)
        End Get
    End Property

    Public ReadOnly Property PRESETS As PRESETSDataTable
        Get
            Return CType(Tables("PRESETS"), PRESETSDataTable)
        End Get
    End Property

    Public Class DEVICESDataTable
        Inherits AutoDataTable(Of DEVICESRow)

        Public Sub New()
            ' After the table name the arguments come in pairs of a column name and a value, and
            ' the pairs match the row properties column for column, down to the value's type:
            ' Integer 0 for id, port, ptz and geolevel, "" for name and address.
            MyBase.New("DEVICES", "id", 0, "name", "", "address", "", "port", 0, "ptz", 0, "geolevel", 0)
        End Sub

        Public Function NewDEVICESRow() As DEVICESRow
            ' DataTable.NewRow builds its row through NewRowFromBuilder, which this class
            ' overrides, so the cast always succeeds; the row stays detached until it is passed to
            ' AddDEVICESRow.
            Return CType(NewRow(), DEVICESRow)
        End Function

        Public Sub AddDEVICESRow(ByVal row As DEVICESRow)
            ' Rows.Add throws if the row already belongs to this or another table, so a row from
            ' NewDEVICESRow can be added only once.
            Rows.Add(row)
        End Sub

        Public Sub RemoveDEVICESRow(ByVal row As DEVICESRow)
            ' Rows.Remove drops the row outright, like Delete followed by AcceptChanges, so it is
            ' not kept as a deleted row for GetChanges or an adapter update.
            Rows.Remove(row)
        End Sub

        Protected Overrides Function NewRowFromBuilder(ByVal builder As DataRowBuilder) As DataRow
            ' DataTable calls this whenever it creates a row, from NewRow or while loading, so
            ' every row held by this table is a DEVICESRow.
            Return New DEVICESRow(builder)
        End Function
    End Class

    Public Class DEVICESRow
        Inherits DataRow

        ''' <summary>
        ''' Friend, so code outside this assembly can get new rows only through NewDEVICESRow.
        ''' </summary>
        Friend Sub New(ByVal builder As DataRowBuilder)
            MyBase.New(builder)
        End Sub

        Public Property id As Integer
            Get
                ' Reads go through GetValue with the column name and the property's type; writes
                ' go through the DataRow indexer, which throws if the table has no column of that
                ' name.
                Return GetValue(Of Integer)("id")
            End Get
            Set(ByVal value As Integer)
                Me("id") = value
            End Set
        End Property

        Public Property name As String
            Get
                Return GetValue(Of String)("name")
            End Get
            Set(ByVal value As String)
                Me("name") = value
            End Set
        End Property

        Public Property address As String
            Get
                Return GetValue(Of String)("address")
            End Get
            Set(ByVal value As String)
                Me("address") = value
            End Set
        End Property

        Public Property port As Integer
            Get
                Return GetValue(Of Integer)("port")
            End Get
            Set(ByVal value As Integer)
                Me("port") = value
            End Set
        End Property

        Public Property ptz As Integer
            Get
                Return GetValue(Of Integer)("ptz")
            End Get
            Set(ByVal value As Integer)
                Me("ptz") = value
            End Set
        End Property

        Public Property geolevel As Integer
            Get
                Return GetValue(Of Integer)("geolevel")
            End Get
            Set(ByVal value As Integer)
                Me("geolevel") = value
            End Set
        End Property
    End Class

    Public Class EVENTSOURCESDataTable
        Inherits AutoDataTable(Of EVENTSOURCESRow)

        Public Sub New()
            ' Only two columns, both Integer, each paired with 0.
            MyBase.New("EVENTSOURCES", "id", 0, "color", 0)
        End Sub

        Public Function NewEVENTSOURCESRow() As EVENTSOURCESRow
            Return CType(NewRow(), EVENTSOURCESRow)
        End Function

        Public Sub AddEVENTSOURCESRow(ByVal row As EVENTSOURCESRow)
            Rows.Add(row)
        End Sub

        Public Sub RemoveEVENTSOURCESRow(ByVal row As EVENTSOURCESRow)
            Rows.Remove(row)
        End Sub

        Protected Overrides Function NewRowFromBuilder(ByVal builder As DataRowBuilder) As DataRow
            ' Same role as in the devices table: without this override NewEVENTSOURCESRow's cast
            ' would fail.
            Return New EVENTSOURCESRow(builder)
        End Function
    End Class

    Public Class EVENTSOURCESRow
        Inherits DataRow

        Friend Sub New(ByVal builder As DataRowBuilder)
            MyBase.New(builder)
        End Sub

        Public Property id As Integer
            Get
                Return GetValue(Of Integer)("id")
            End Get
            Set(ByVal value As Integer)
                Me("id") = value
            End Set
        End Property

        Public Property color As Integer
            Get
                Return GetValue(Of Integer)("color")
            End Get
            Set(ByVal value As Integer)
                Me("color") = value
            End Set
        End Property
    End Class

    Public Class RESTRICTIONSDataTable
        Inherits AutoDataTable(Of RESTRICTIONSRow)

        Public Sub New()
            ' userinternalid is the one Long column: its pair carries 0L and its property reads
            ' GetValue(Of Long), so a change to one must be made to the other; rights is the only
            ' string column, paired with "".
            MyBase.New("RESTRICTIONS", "userinternalid", 0L, "userid", 0, "deviceid", 0, "rights", "", "ptzpriority", 0, "talkpriority", 0, "protectlevel", 0, "recordlimit", 0)
        End Sub

        Public Function NewRESTRICTIONSRow() As RESTRICTIONSRow
            ' Detached until AddRESTRICTIONSRow; the row belongs to this table only, not to the
            ' devices or presets tables.
            Return CType(NewRow(), RESTRICTIONSRow)
        End Function

        Public Sub AddRESTRICTIONSRow(ByVal row As RESTRICTIONSRow)
            Rows.Add(row)
        End Sub

        Public Sub RemoveRESTRICTIONSRow(ByVal row As RESTRICTIONSRow)
            Rows.Remove(row)
        End Sub

        Protected Overrides Function NewRowFromBuilder(ByVal builder As DataRowBuilder) As DataRow
            Return New RESTRICTIONSRow(builder)
        End Function
    End Class

    Public Class RESTRICTIONSRow
        Inherits DataRow

        Friend Sub New(ByVal builder As DataRowBuilder)
            MyBase.New(builder)
        End Sub

        Public Property userinternalid As Long
            Get
                ' Read as Long, matching the 0L given to the base constructor; the other
                ' restriction numbers are Integer.
                Return GetValue(Of Long)("userinternalid")
            End Get
            Set(ByVal value As Long)
                Me("userinternalid") = value
            End Set
        End Property

        Public Property userid As Integer
            Get
                Return GetValue(Of Integer)("userid")
            End Get
            Set(ByVal value As Integer)
                Me("userid") = value
            End Set
        End Property

        Public Property deviceid As Integer
            Get
                Return GetValue(Of Integer)("deviceid")
            End Get
            Set(ByVal value As Integer)
                Me("deviceid") = value
            End Set
        End Property

        Public Property rights As String
            Get
                Return GetValue(Of String)("rights")
            End Get
            Set(ByVal value As String)
                Me("rights") = value
            End Set
        End Property

        Public Property ptzpriority As Integer
            Get
                Return GetValue(Of Integer)("ptzpriority")
            End Get
            Set(ByVal value As Integer)
                Me("ptzpriority") = value
            End Set
        End Property

        Public Property talkpriority As Integer
            Get
                Return GetValue(Of Integer)("talkpriority")
            End Get
            Set(ByVal value As Integer)
                Me("talkpriority") = value
            End Set
        End Property

        Public Property protectlevel As Integer
            Get
                Return GetValue(Of Integer)("protectlevel")
            End Get
            Set(ByVal value As Integer)
                Me("protectlevel") = value
            End Set
        End Property

        Public Property recordlimit As Integer
            Get
                Return GetValue(Of Integer)("recordlimit")
            End Get
            Set(ByVal value As Integer)
                Me("recordlimit") = value
            End Set
        End Property
    End Class

    Public Class PRESETSDataTable
        Inherits AutoDataTable(Of PRESETSRow)

        Public Sub New()
            ' Presets carry only an Integer id and a string name, paired with 0 and "".
            MyBase.New("PRESETS", "id", 0, "name", "")
        End Sub

        Public Function NewPRESETSRow() As PRESETSRow
            Return CType(NewRow(), PRESETSRow)
        End Function

        Public Sub AddPRESETSRow(ByVal row As PRESETSRow)
            Rows.Add(row)
        End Sub

        Public Sub RemovePRESETSRow(ByVal row As PRESETSRow)
            Rows.Remove(row)
        End Sub

        Protected Overrides Function NewRowFromBuilder(ByVal builder As DataRowBuilder) As DataRow
            ' Keeps every row of the presets table a PRESETSRow, so the cast in NewPRESETSRow
            ' holds.
            Return New PRESETSRow(builder)
        End Function
    End Class

    Public Class PRESETSRow
        Inherits DataRow

        Friend Sub New(ByVal builder As DataRowBuilder)
            MyBase.New(builder)
        End Sub

        Public Property id As Integer
            Get
                Return GetValue(Of Integer)("id")
            End Get
            Set(ByVal value As Integer)
                Me("id") = value
            End Set
        End Property

        Public Property name As String
            Get
                Return GetValue(Of String)("name")
            End Get
            Set(ByVal value As String)
                Me("name") = value
            End Set
        End Property
    End Class
End Class
