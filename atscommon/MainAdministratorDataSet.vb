''' <summary>
''' The system as the administration server describes it: users, groups, event texts, map
''' elements, custom objects and stored URLs.
''' </summary>
Public Class MainAdministratorDataSet
    Inherits DataSet

    ''' <summary>
    ''' Seven tables are added in a fixed order, which is their order in Tables; each table's name
    ''' comes from its own constructor and the properties below depend on it.
    ''' </summary>
    Public Sub New()
        DataSetName = "MainAdministratorDataSet"
        Tables.Add(New USERSDataTable)
        Tables.Add(New USERGROUPDataTable)
        Tables.Add(New EVENTDEVICESDataTable)
        Tables.Add(New EVENTTEXTDataTable)
        Tables.Add(New OBJECTELEMENTSDataTable)
        Tables.Add(New CUSTOMOBJECTDataTable)
        Tables.Add(New URLDataTable)
    End Sub

    Public ReadOnly Property USERS As USERSDataTable
        Get
            ' Looked up by name on every call; if "USERS" and the name in USERSDataTable drift
            ' apart the property returns Nothing, and a table of another class under this name
            ' makes the CType throw InvalidCastException.
            Return CType(Tables("USERS"), USERSDataTable)
        End Get
    End Property

    Public ReadOnly Property USERGROUP As USERGROUPDataTable
        Get
            Return CType(Tables("USERGROUP"), USERGROUPDataTable)
        End Get
    End Property

    Public ReadOnly Property EVENTDEVICES As EVENTDEVICESDataTable
        Get
            Return CType(Tables("EVENTDEVICES"), EVENTDEVICESDataTable)
        End Get
    End Property

    Public ReadOnly Property EVENTTEXT As EVENTTEXTDataTable
        Get
            Return CType(Tables("EVENTTEXT"), EVENTTEXTDataTable)
        End Get
    End Property

    Public ReadOnly Property OBJECTELEMENTS As OBJECTELEMENTSDataTable
        Get
            Return CType(Tables("OBJECTELEMENTS"), OBJECTELEMENTSDataTable)
        End Get
    End Property

    ''' <summary>
    ''' Same name rule as the other table properties; "CUSTOMOBJECT" must match the name in
    ''' CUSTOMOBJECTDataTable.
    ''' </summary>
    Public ReadOnly Property CUSTOMOBJECT As CUSTOMOBJECTDataTable
        Get
            Return CType(Tables("CUSTOMOBJECT"), CUSTOMOBJECTDataTable)
        End Get
    End Property

    Public ReadOnly Property URL As URLDataTable
        Get
            Return CType(Tables("URL"), URLDataTable)
        End Get
    End Property

    Public Class USERSDataTable
        Inherits AutoDataTable(Of USERSRow)

        Public Sub New()
            ' dynamicgroupids defaults to the text "EMPTY", not "", so a new user row, or one
            ' whose value was set to Nothing, reads "EMPTY"; code looking for an empty value has
            ' to test for that text. The 0L makes internalid an Int64 column beside the Int32 id.
            MyBase.New("USERS", "id", 0, "username", "", "groupid", 0, "dynamicgroupids", "EMPTY", "internalid", 0L)
        End Sub

        Public Function NewUSERSRow() As USERSRow
            ' The cast holds because NewRowFromBuilder returns a USERSRow; the row carries the
            ' defaults above and stays outside Rows until AddUSERSRow.
            Return CType(NewRow(), USERSRow)
        End Function

        Public Sub AddUSERSRow(ByVal row As USERSRow)
            ' No primary key or unique constraint is defined, so two rows with the same id or
            ' username are both accepted.
            Rows.Add(row)
        End Sub

        Public Sub RemoveUSERSRow(ByVal row As USERSRow)
            ' Removes the row outright rather than marking it Deleted, so RejectChanges cannot
            ' bring it back.
            Rows.Remove(row)
        End Sub

        Protected Overrides Function NewRowFromBuilder(ByVal builder As DataRowBuilder) As DataRow
            ' Makes NewRow, Select and Item hand out USERSRow objects; without it the casts in
            ' this table would fail.
            Return New USERSRow(builder)
        End Function
    End Class

    Public Class USERSRow
        Inherits DataRow

        ''' <summary>
        ''' Friend, so outside the assembly rows come only from NewUSERSRow.
        ''' </summary>
        Friend Sub New(ByVal builder As DataRowBuilder)
            MyBase.New(builder)
        End Sub

        Public Property id As Integer
            Get
                ' Reads through GetValue, so a DBNull cell gives the default 0 instead of an
                ' exception.
                Return GetValue(Of Integer)("id")
            End Get
            Set(ByVal value As Integer)
                Me("id") = value
            End Set
        End Property

        Public Property username As String
            Get
                Return GetValue(Of String)("username")
            End Get
            Set(ByVal value As String)
                ' Changes the row's current value; after AcceptChanges such a change sets RowState
                ' to Modified, and the earlier value stays readable as the Original version.
                Me("username") = value
            End Set
        End Property

        Public Property groupid As Integer
            Get
                Return GetValue(Of Integer)("groupid")
            End Get
            Set(ByVal value As Integer)
                Me("groupid") = value
            End Set
        End Property

        Public Property dynamicgroupids As String
            Get
                ' Returns "EMPTY", the column default, when the cell holds DBNull.
                Return GetValue(Of String)("dynamicgroupids")
            End Get
            Set(ByVal value As String)
                Me("dynamicgroupids") = value
            End Set
        End Property

        Public Property internalid As Long
            Get
                ' Long, matching the Int64 column made from 0L; the same field in USERGROUP is
                ' Long as well.
                Return GetValue(Of Long)("internalid")
            End Get
            Set(ByVal value As Long)
                Me("internalid") = value
            End Set
        End Property
    End Class

    Public Class USERGROUPDataTable
        Inherits AutoDataTable(Of USERGROUPRow)

        Public Sub New()
            ' Three columns: id and eyes as Int32 from 0, internalid as Int64 from 0L; all read 0
            ' on a fresh row.
            MyBase.New("USERGROUP", "id", 0, "internalid", 0L, "eyes", 0)
        End Sub

        Public Function NewUSERGROUPRow() As USERGROUPRow
            ' Returns a detached row; it is not in USERGROUP until AddUSERGROUPRow.
            Return CType(NewRow(), USERGROUPRow)
        End Function

        Public Sub AddUSERGROUPRow(ByVal row As USERGROUPRow)
            Rows.Add(row)
        End Sub

        Public Sub RemoveUSERGROUPRow(ByVal row As USERGROUPRow)
            Rows.Remove(row)
        End Sub

        Protected Overrides Function NewRowFromBuilder(ByVal builder As DataRowBuilder) As DataRow
            Return New USERGROUPRow(builder)
        End Function
    End Class

    Public Class USERGROUPRow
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

        Public Property internalid As Long
            Get
                ' Reads through GetValue as Long; the column type from 0L makes the cast a plain
                ' unboxing.
                Return GetValue(Of Long)("internalid")
            End Get
            Set(ByVal value As Long)
                Me("internalid") = value
            End Set
        End Property

        Public Property eyes As Integer
            Get
                ' eyes is a plain Int32 with default 0; the row neither limits nor checks its
                ' value.
                Return GetValue(Of Integer)("eyes")
            End Get
            Set(ByVal value As Integer)
                Me("eyes") = value
            End Set
        End Property
    End Class

    Public Class EVENTDEVICESDataTable
        Inherits AutoDataTable(Of EVENTDEVICESRow)

        Public Sub New()
            ' No id column and no unique constraint, so the same eventsourceid may appear in
            ' several rows, and a Select filtering on it returns all of them.
            MyBase.New("EVENTDEVICES", "eventsourceid", 0, "alarmview", 0, "position", 0)
        End Sub

        Public Function NewEVENTDEVICESRow() As EVENTDEVICESRow
            Return CType(NewRow(), EVENTDEVICESRow)
        End Function

        Public Sub AddEVENTDEVICESRow(ByVal row As EVENTDEVICESRow)
            Rows.Add(row)
        End Sub

        Public Sub RemoveEVENTDEVICESRow(ByVal row As EVENTDEVICESRow)
            Rows.Remove(row)
        End Sub

        Protected Overrides Function NewRowFromBuilder(ByVal builder As DataRowBuilder) As DataRow
            Return New EVENTDEVICESRow(builder)
        End Function
    End Class

    Public Class EVENTDEVICESRow
        Inherits DataRow

        Friend Sub New(ByVal builder As DataRowBuilder)
            MyBase.New(builder)
        End Sub

        Public Property eventsourceid As Integer
            Get
                Return GetValue(Of Integer)("eventsourceid")
            End Get
            Set(ByVal value As Integer)
                Me("eventsourceid") = value
            End Set
        End Property

        Public Property alarmview As Integer
            Get
                Return GetValue(Of Integer)("alarmview")
            End Get
            Set(ByVal value As Integer)
                Me("alarmview") = value
            End Set
        End Property

        Public Property position As Integer
            Get
                ' Plain Int32; to get rows in this order call Select with a sort, e.g.
                ' EVENTDEVICES.Select("alarmview = 1", "position") gives EVENTDEVICESRow() sorted
                ' ascending by position.
                Return GetValue(Of Integer)("position")
            End Get
            Set(ByVal value As Integer)
                Me("position") = value
            End Set
        End Property
    End Class

    Public Class EVENTTEXTDataTable
        Inherits AutoDataTable(Of EVENTTEXTRow)

        Public Sub New()
            ' Two columns; description defaults to "", so a row whose description was never set
            ' reads as empty text.
            MyBase.New("EVENTTEXT", "id", 0, "description", "")
        End Sub

        Public Function NewEVENTTEXTRow() As EVENTTEXTRow
            Return CType(NewRow(), EVENTTEXTRow)
        End Function

        Public Sub AddEVENTTEXTRow(ByVal row As EVENTTEXTRow)
            Rows.Add(row)
        End Sub

        Public Sub RemoveEVENTTEXTRow(ByVal row As EVENTTEXTRow)
            Rows.Remove(row)
        End Sub

        Protected Overrides Function NewRowFromBuilder(ByVal builder As DataRowBuilder) As DataRow
            ' Gives EVENTTEXT rows the EVENTTEXTRow class, which the CType in NewEVENTTEXTRow and
            ' the copy in Select rely on.
            Return New EVENTTEXTRow(builder)
        End Function
    End Class

    Public Class EVENTTEXTRow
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

        Public Property description As String
            Get
                Return GetValue(Of String)("description")
            End Get
            Set(ByVal value As String)
                ' Assigning Nothing clears the cell to DBNull, and the getter then gives "" again.
                Me("description") = value
            End Set
        End Property
    End Class

    Public Class OBJECTELEMENTSDataTable
        Inherits AutoDataTable(Of OBJECTELEMENTSRow)

        Public Sub New()
            ' All four columns are Int32 with default 0; no key is defined, so the same pair of
            ' objectid and elementid may be stored twice.
            MyBase.New("OBJECTELEMENTS", "objectid", 0, "elementid", 0, "color", 0, "geolevel", 0)
        End Sub

        Public Function NewOBJECTELEMENTSRow() As OBJECTELEMENTSRow
            Return CType(NewRow(), OBJECTELEMENTSRow)
        End Function

        Public Sub AddOBJECTELEMENTSRow(ByVal row As OBJECTELEMENTSRow)
            Rows.Add(row)
        End Sub

        Public Sub RemoveOBJECTELEMENTSRow(ByVal row As OBJECTELEMENTSRow)
            Rows.Remove(row)
        End Sub

        Protected Overrides Function NewRowFromBuilder(ByVal builder As DataRowBuilder) As DataRow
            Return New OBJECTELEMENTSRow(builder)
        End Function
    End Class

    Public Class OBJECTELEMENTSRow
        Inherits DataRow

        Friend Sub New(ByVal builder As DataRowBuilder)
            MyBase.New(builder)
        End Sub

        Public Property objectid As Integer
            Get
                ' objectid is a plain Int32; no relation in this data set ties it to another
                ' table.
                Return GetValue(Of Integer)("objectid")
            End Get
            Set(ByVal value As Integer)
                Me("objectid") = value
            End Set
        End Property

        Public Property elementid As Integer
            Get
                Return GetValue(Of Integer)("elementid")
            End Get
            Set(ByVal value As Integer)
                Me("elementid") = value
            End Set
        End Property

        Public Property color As Integer
            Get
                ' An Int32 is wide enough for a Color.ToArgb value, which Converter.RestoreColor
                ' turns back into a Color; a fresh row's 0 gives fully transparent black.
                Return GetValue(Of Integer)("color")
            End Get
            Set(ByVal value As Integer)
                Me("color") = value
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

    Public Class CUSTOMOBJECTDataTable
        Inherits AutoDataTable(Of CUSTOMOBJECTRow)

        Public Sub New()
            MyBase.New("CUSTOMOBJECT", "id", 0, "user", "", "color", 0)
        End Sub

        Public Function NewCUSTOMOBJECTRow() As CUSTOMOBJECTRow
            Return CType(NewRow(), CUSTOMOBJECTRow)
        End Function

        Public Sub AddCUSTOMOBJECTRow(ByVal row As CUSTOMOBJECTRow)
            Rows.Add(row)
        End Sub

        Public Sub RemoveCUSTOMOBJECTRow(ByVal row As CUSTOMOBJECTRow)
            Rows.Remove(row)
        End Sub

        Protected Overrides Function NewRowFromBuilder(ByVal builder As DataRowBuilder) As DataRow
            ' Without this override NewRow would build plain DataRow objects and the cast in
            ' NewCUSTOMOBJECTRow would throw InvalidCastException.
            Return New CUSTOMOBJECTRow(builder)
        End Function
    End Class

    Public Class CUSTOMOBJECTRow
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

        Public Property user As String
            Get
                ' user reads "" for a row never given one; no constraint links this column to
                ' USERS.
                Return GetValue(Of String)("user")
            End Get
            Set(ByVal value As String)
                Me("user") = value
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

    Public Class URLDataTable
        Inherits AutoDataTable(Of URLRow)

        Public Sub New()
            ' Every column is a String with default "", so a new or cleared row reads "" for
            ' address, username and password alike; no column is unique.
            MyBase.New("URL", "address", "", "username", "", "password", "")
        End Sub

        Public Function NewURLRow() As URLRow
            Return CType(NewRow(), URLRow)
        End Function

        Public Sub AddURLRow(ByVal row As URLRow)
            Rows.Add(row)
        End Sub

        Public Sub RemoveURLRow(ByVal row As URLRow)
            Rows.Remove(row)
        End Sub

        Protected Overrides Function NewRowFromBuilder(ByVal builder As DataRowBuilder) As DataRow
            ' Gives URL rows the URLRow class so that the typed properties are reachable on rows
            ' from Select and Item.
            Return New URLRow(builder)
        End Function
    End Class

    Public Class URLRow
        Inherits DataRow

        Friend Sub New(ByVal builder As DataRowBuilder)
            MyBase.New(builder)
        End Sub

        Public Property address As String
            Get
                ' address is stored as given; nothing here parses or checks it as a URL.
                Return GetValue(Of String)("address")
            End Get
            Set(ByVal value As String)
                Me("address") = value
            End Set
        End Property

        Public Property username As String
            Get
                Return GetValue(Of String)("username")
            End Get
            Set(ByVal value As String)
                Me("username") = value
            End Set
        End Property

        Public Property password As String
            Get
                ' Read through GetValue, so DBNull comes back as "".
                Return GetValue(Of String)("password")
            End Get
            Set(ByVal value As String)
                Me("password") = value
            End Set
        End Property
    End Class
End Class
