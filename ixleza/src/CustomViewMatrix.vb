' Models a grid of columns by rows where each cell holds an element id, and cells sharing an id
' form one merged rectangle. basematrix is the source of truth, and createelementmatrix rebuilds
' elementmatrix from it after every change, giving each id its bounds plus four attributes
' unpacked from physicsdictionary. Merge and Union edit and query rectangles, and Normalize
' renumbers ids from zero. The constructor reads the same view and physics strings that
' SerializeView and SerializePhysics write.
Imports atscomm.Converter

Public Class CustomViewMatrix
    Private matrixcolumnsproperty As Integer
    Private matrixrowsproperty As Integer
    Public ReadOnly Property Columns As Integer
        Get
            Return matrixcolumnsproperty
        End Get
    End Property
    Public ReadOnly Property Rows As Integer
        Get
            Return matrixrowsproperty
        End Get
    End Property

    Private matrixelements As Integer
    Private matrixsize As Integer
    ''' <summary>
    ''' Indexed (x, y), column first, holding the element id of each cell.
    ''' </summary>
    Private basematrix As Short(,)
    ''' <summary>
    ''' Sorted by id, which fixes the order in which Normalize hands out new ids.
    ''' </summary>
    Private elementmatrix As New SortedDictionary(Of Short, cMatrixElement)
    ''' <summary>
    ''' Maps an element id to packed attributes: gravity in bits 0–3, magnet in bits 4–7, active in
    ''' bits 8–11, detail from bit 12 up; an id with no entry means gravity 5 and the rest 0.
    ''' </summary>
    Private physicsdictionary As New Dictionary(Of Short, Integer)

    Private Sub createbasematrix()
        For y As Integer = 0 To matrixrowsproperty - 1 Step 1
            For x As Integer = 0 To matrixcolumnsproperty - 1 Step 1
                ' Row-major numbering gives every cell its own id; with 3 columns, cell (1,2) gets
                ' 2*3+1 = 7.
                Dim value As Short = (y * matrixcolumnsproperty) + x
                basematrix(x, y) = value
            Next
        Next
    End Sub

    Private Sub createelementmatrix()
        elementmatrix.Clear()
        For y As Integer = 0 To matrixrowsproperty - 1 Step 1
            For x As Integer = 0 To matrixcolumnsproperty - 1 Step 1
                Dim value As Short = basematrix(x, y)
                ' Rows are scanned top to bottom and left to right, so the first cell met for an
                ' id is its top-left corner, and later cells of that id are skipped.
                If elementmatrix.ContainsKey(value) Then Continue For
                Dim gravity As Integer = 5
                Dim magnet As Integer = 0
                Dim active As Integer = 0
                Dim detail As Integer = 0
                Dim physicsvalue As Integer
                If physicsdictionary.TryGetValue(value, physicsvalue) Then
                    gravity = physicsvalue And &HF
                    magnet = (physicsvalue >> 4) And &HF
                    active = (physicsvalue >> 8) And &HF
                    detail = physicsvalue >> 12
                End If
                ' Bounds come from counting equal ids rightward along the corner's row and
                ' downward along its column; a 2x2 block of id 0 at the origin counts one each way
                ' and gets left 0, top 0, right 1, bottom 1.
                elementmatrix.Add(value,
                              New cMatrixElement(value, x, y, x + getxoffset(x, y, value), y + getyoffset(x, y, value), gravity, magnet, active, detail))
            Next
        Next
    End Sub

    Private Function getxoffset(ByVal x As Integer, ByVal y As Integer, ByVal lookupvalue As Short) As Integer
        Dim retval As Integer
        For i As Integer = x + 1 To matrixcolumnsproperty - 1 Step 1
            If basematrix(i, y) <> lookupvalue Then Exit For
            retval += 1
        Next
        Return retval
    End Function
    Private Function getyoffset(ByVal x As Integer, ByVal y As Integer, ByVal lookupvalue As Short) As Integer
        Dim retval As Integer
        For i As Integer = y + 1 To matrixrowsproperty - 1 Step 1
            If basematrix(x, i) <> lookupvalue Then Exit For
            retval += 1
        Next
        Return retval
    End Function

    Private Sub fillvalue(ByVal left As Integer, ByVal top As Integer, ByVal right As Integer, ByVal bottom As Integer, ByVal value As Short)
        For y As Integer = top To bottom Step 1
            For x As Integer = left To right Step 1
                basematrix(x, y) = value
            Next
        Next
    End Sub

    ''' <summary>
    ''' Grows the rectangle to cover every element it touches and adds each such element to
    ''' selection. It calls itself again whenever any edge moved, since the larger rectangle may now
    ''' touch more elements. The matrix edges limit the growth, so it stops once a pass moves no
    ''' edge.
    ''' </summary>
    Private Sub unioncore(ByRef left As Integer, ByRef top As Integer, ByRef right As Integer, ByRef bottom As Integer, ByVal selection As Dictionary(Of Short, cMatrixElement))
        Dim sourceleft As Integer = left
        Dim sourcetop As Integer = top
        Dim sourceright As Integer = right
        Dim sourcebottom As Integer = bottom
        Dim hasexpanded As Boolean = False
        For Each pair As KeyValuePair(Of Short, cMatrixElement) In elementmatrix
            If pair.Value.Intersects(left, top, right, bottom) Then
                If pair.Value.left < sourceleft Then
                    sourceleft = pair.Value.left
                    hasexpanded = True
                End If
                If pair.Value.top < sourcetop Then
                    sourcetop = pair.Value.top
                    hasexpanded = True
                End If
                If pair.Value.right > sourceright Then
                    sourceright = pair.Value.right
                    hasexpanded = True
                End If
                If pair.Value.bottom > sourcebottom Then
                    sourcebottom = pair.Value.bottom
                    hasexpanded = True
                End If
                If Not selection.ContainsKey(pair.Key) Then selection.Add(pair.Key, pair.Value)
            End If
        Next
        left = sourceleft
        top = sourcetop
        right = sourceright
        bottom = sourcebottom
        If hasexpanded Then unioncore(left, top, right, bottom, selection)
    End Sub

    Private Sub createphysicsdictionary(ByVal physicsdescription As String)
        ' An empty description leaves the dictionary as it is, so every id keeps default
        ' attributes.
        If physicsdescription = "" Then Return
        Dim physicstokens As String() = physicsdescription.Split("|"c)
        For i As Integer = 0 To physicstokens.Length - 1 Step 1
            Dim tokens As String() = physicstokens(i).Split(":"c)
            Dim sheetid As Short = ToShort(tokens(0), True)
            Dim physicsvalue As Integer = ToInteger(tokens(1), True)
            ' Entries are "id:value" separated by "|"; Dictionary.Add throws on a repeated id.
            physicsdictionary.Add(sheetid, physicsvalue)
        Next
    End Sub
    Private Function isdefaultphysics(ByVal physics As Integer) As Boolean
        Dim g As Integer = physics And &HF
        Dim m As Integer = (physics >> 4) And &HF
        Dim a As Integer = (physics >> 8) And &HF
        Dim d As Integer = physics >> 12
        Return (g = 5) AndAlso (m = 0) AndAlso (a = 0) AndAlso (d = 0)
    End Function

    ''' <summary>
    ''' viewdescription is "columns|rows|hex", with two hex digits per cell in row-major order;
    ''' "2|1|0000" gives two cells that both hold id 0 and so become one element spanning both.
    ''' </summary>
    Public Sub New(ByVal viewdescription As String, ByVal physicsdescription As String)
        Dim tokens As String() = viewdescription.Split("|"c)
        matrixcolumnsproperty = ToInteger(tokens(0), True)
        matrixrowsproperty = ToInteger(tokens(1), True)
        matrixelements = matrixcolumnsproperty * matrixrowsproperty
        matrixsize = matrixelements * 2
        ReDim basematrix(matrixcolumnsproperty - 1, matrixrowsproperty - 1)
        ' With no hex part each cell gets its own id, and physicsdescription is not read at all.
        If tokens(2) = "" Then
            createbasematrix()
        Else
            Dim pos As Integer
            Dim hex As String
            For y As Integer = 0 To matrixrowsproperty - 1 Step 1
                For x As Integer = 0 To matrixcolumnsproperty - 1 Step 1
                    hex = tokens(2).Substring(pos, 2)
                    basematrix(x, y) = Convert.ToByte(hex, 16)
                    pos += 2
                Next
            Next
            createphysicsdictionary(physicsdescription)
        End If
        createelementmatrix()
    End Sub

    ''' <summary>
    ''' Keeps only the low offset hex digits of each packed value: offset 2 keeps gravity and magnet
    ''' and clears active and detail, and offset 3 also keeps active. elementmatrix is not rebuilt
    ''' here.
    ''' </summary>
    Public Sub RemoveFeaturesFrom(ByVal offset As Integer)
        Dim mask As Integer
        Select Case offset
            Case 2 : mask = &HFF
            Case 3 : mask = &HFFF
            Case 4 : mask = &HFFFF
            Case 5 : mask = &HFFFFF
            Case 6 : mask = &HFFFFFF
            Case 7 : mask = &HFFFFFFF
        End Select
        Dim sheetidlist As New List(Of Short)(physicsdictionary.Keys)
        sheetidlist.ForEach(Sub(key) physicsdictionary(key) = physicsdictionary(key) And mask)
    End Sub

    Public Function GetElementMatrix() As SortedDictionary(Of Short, cMatrixElement)
        Return elementmatrix
    End Function

    ''' <summary>
    ''' Orders the corners, then paints the id of the top-left cell over the whole rectangle. It
    ''' does not widen the rectangle over partly covered elements; Union returns widened bounds
    ''' through its ByRef arguments.
    ''' </summary>
    Public Sub Merge(ByVal left As Integer, ByVal top As Integer, ByVal right As Integer, ByVal bottom As Integer)
        If left > right Then
            Dim swap As Integer = left
            left = right
            right = swap
        End If
        If top > bottom Then
            Dim swap As Integer = top
            top = bottom
            bottom = swap
        End If
        Dim value As Short = basematrix(left, top)
        For y As Integer = top To bottom Step 1
            For x As Integer = left To right Step 1
                basematrix(x, y) = value
            Next
        Next
        createelementmatrix()
    End Sub

    ''' <summary>
    ''' Returns every element touching the rectangle and, through the ByRef arguments, the smallest
    ''' rectangle that wholly contains them; a single cell inside a 2x2 element widens to that
    ''' element's bounds.
    ''' </summary>
    Public Function Union(ByRef left As Integer, ByRef top As Integer, ByRef right As Integer, ByRef bottom As Integer) As Dictionary(Of Short, cMatrixElement)
        Dim retval As New Dictionary(Of Short, cMatrixElement)
        Dim swap As Integer
        If left > right Then
            swap = left
            left = right
            right = swap
        End If
        If top > bottom Then
            swap = top
            top = bottom
            bottom = swap
        End If
        unioncore(left, top, right, bottom, retval)
        Return retval
    End Function

    ''' <summary>
    ''' Renumbers elements 0, 1, 2 and so on in ascending old-id order by repainting each rectangle.
    ''' Only non-default attributes carry over under the new ids, since a missing entry means the
    ''' defaults anyway.
    ''' </summary>
    Public Sub Normalize()
        Dim currentvalue As Short
        Dim maptooriginal As New Dictionary(Of Short, Integer)
        Dim currentphysics As Integer
        For Each pair As KeyValuePair(Of Short, cMatrixElement) In elementmatrix
            ' elementmatrix is only rebuilt after the loop, so each pass still reads the old
            ' bounds while basematrix is repainted.
            fillvalue(pair.Value.left, pair.Value.top, pair.Value.right, pair.Value.bottom, currentvalue)
            If physicsdictionary.TryGetValue(pair.Value.value, currentphysics) AndAlso Not isdefaultphysics(currentphysics) Then maptooriginal.Add(currentvalue, currentphysics)
            currentvalue += 1
        Next
        physicsdictionary = maptooriginal
        createelementmatrix()
    End Sub

    Public Function SerializeView() As String
        Dim sb As New Text.StringBuilder(matrixsize)
        Dim currentbyte As Short
        Dim currenthex As String
        For y As Integer = 0 To matrixrowsproperty - 1 Step 1
            For x As Integer = 0 To matrixcolumnsproperty - 1 Step 1
                currentbyte = basematrix(x, y)
                ' Each id is written as hex padded to at least two digits, the constructor reading
                ' exactly two per cell.
                currenthex = Hex(currentbyte).PadLeft(2, "0"c)
                sb.Append(currenthex)
            Next
        Next
        Return atscomm.Converter.ToString(matrixcolumnsproperty) & "|" & atscomm.Converter.ToString(matrixrowsproperty) & "|" & sb.ToString
    End Function
    Public Function SerializePhysics() As String
        Dim sb As New Text.StringBuilder
        For Each pair As KeyValuePair(Of Short, Integer) In physicsdictionary
            Dim item As String = atscomm.Converter.ToString(pair.Key) & ":" & atscomm.Converter.ToString(pair.Value) & "|"
            sb.Append(item)
        Next
        ' Drops the trailing separator; an empty dictionary gives an empty string.
        If sb.Length > 0 Then sb.Length -= 1
        Return sb.ToString
    End Function

    ''' <summary>
    ''' A newgravity below zero keeps the current gravity, and each toggle flips its flag between 0
    ''' and 1, any nonzero value counting as set. The result goes to both the element and
    ''' physicsdictionary; gravity 7 with magnet and detail set packs to (1&lt;&lt;12) Or
    ''' (1&lt;&lt;4) Or 7 = 4119.
    ''' </summary>
    Public Sub UpdatePhysics(ByVal element As cMatrixElement, ByVal newgravity As Integer, ByVal togglemagnet As Boolean, ByVal toggleactive As Boolean, ByVal toggledetail As Boolean)
        Dim physicsvalue As Integer
        Dim gravity As Integer
        Dim magnet As Integer
        Dim active As Integer
        Dim detail As Integer
        If Not physicsdictionary.TryGetValue(element.value, physicsvalue) Then
            gravity = 5
            magnet = 0
            active = 0
            detail = 0
        Else
            gravity = physicsvalue And &HF
            magnet = (physicsvalue >> 4) And &HF
            active = (physicsvalue >> 8) And &HF
            detail = physicsvalue >> 12
        End If
        If newgravity > -1 Then gravity = newgravity
        If togglemagnet Then magnet = If(magnet <> 0, 0, 1)
        If toggleactive Then active = If(active <> 0, 0, 1)
        If toggledetail Then detail = If(detail <> 0, 0, 1)
        physicsvalue = (detail << 12) Or (active << 8) Or (magnet << 4) Or gravity
        element.gravity = gravity
        element.magnet = magnet
        element.active = active
        element.detail = detail
        physicsdictionary(element.value) = physicsvalue
    End Sub
End Class
