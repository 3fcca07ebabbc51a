' Implements a weekly time-slot editor: seven rows of 96 quarter-hour cells, 672 in all, each
' storing the colour of one of up to five options. Setup assigns the option colours and captions.
' GetDay and SetDay convert one day's cells to and from a string with one character per quarter,
' through the option colour-to-index mapping. Mouse handlers recolour cells with the active
' option: dragging paints a range from an anchor, a double click fills a row, and a further click
' soon after fills the whole week. CustomPaint draws the cells in the same row-major order the
' array uses.
Imports DevExpress.Utils.Drawing
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository

Imports atscomm
Imports ixleza
Imports atsskin

Public Class ucScheduler
    Inherits SkinUserControl

    ''' <summary>
    ''' Raised only when a mouse drag begins, before any cell is recoloured. SetDay and Clear do not
    ''' raise it.
    ''' </summary>
    Public Event Changed()

    ''' <summary>
    ''' Five-entry colour sets shaped for Setup's colors argument. Entry 0 becomes option 0's
    ''' colour, which right-button painting uses and which unmatched colours map back to.
    ''' </summary>
    Public COLORSCHEME1() As Color = {Skin.KNOWNCOLORS.SKINTEXTBACKCOLOR, Skin.KNOWNCOLORS.SKINTEXTLOWCOLOR, Skin.KNOWNCOLORS.SKINSELECTLIGHTCOLOR, Skin.KNOWNCOLORS.SKINSELECTCOLORMODERN, Color.OrangeRed}
    Public COLORSCHEME2() As Color = {Skin.KNOWNCOLORS.SKINTEXTBACKCOLOR, Skin.KNOWNCOLORS.SKINSELECTLIGHTCOLOR, Skin.KNOWNCOLORS.SKINSELECTCOLORMODERN, Color.Empty, Color.Empty}
    Public COLORSCHEME3() As Color = {Skin.KNOWNCOLORS.SKINTEXTBACKCOLOR, Skin.KNOWNCOLORS.SKINSELECTLIGHTCOLOR, Skin.KNOWNCOLORS.SKINSELECTCOLORMODERN, Color.SlateBlue, Color.Empty}

    ''' <summary>
    ''' Unscaled pixel sizes. OnHandleCreated multiplies them by the skin's DPI factors.
    ''' </summary>
    Private Const BARWIDTH As Integer = 8
    Private Const BARHEIGHT As Integer = 20
    Private Const BARSPACER As Integer = 8

    Private Const TEXTXOFFSET As Integer = 40
    Private Const TEXTYOFFSET As Integer = 30

    ''' <summary>
    ''' Quarter-hours per day: 24 hours times 4.
    ''' </summary>
    Private Const QCOUNT As Integer = 96
    ''' <summary>
    ''' Cells in the week: 7 days times 96 quarters. Cell index = day * 96 + quarter.
    ''' </summary>
    Private Const MASTERCOUNT As Integer = 672

    ''' <summary>
    ''' 96 "0" characters, one per quarter, in the form SetDay reads.
    ''' </summary>
    Public Shared EMPTYSCHEDULE As String = "".PadRight(QCOUNT, "0"c)

    ''' <summary>
    ''' Setup replaces these labels. Painting reads indexes 0 to 6, so any replacement needs seven
    ''' entries.
    ''' </summary>
    Private drawdaylabels() As String = {"Mo", "Tu", "We", "Th", "Fr", "Sa", "Su"}
    Private drawbarwidth As Integer
    Private drawbarheight As Integer
    Private drawbarspacer As Integer
    Private drawtotalwidth As Integer
    Private drawtotalheight As Integer

    Private drawstartx As Integer
    Private drawstarty As Integer

    ''' <summary>
    ''' One colour per cell, in the same order as the painted grid and the GetDay strings.
    ''' </summary>
    Private schedulecolors(MASTERCOUNT - 1) As Color

    Private enabledproperty As Boolean = True
    Private activeindex As Integer
    Private activecolor As Color

    Private mycursor As Cursor
    Private rightbuttonused As Boolean

    ''' <summary>
    ''' Absolute cell index where the current drag started. -1 means no drag anchor is set.
    ''' </summary>
    Private activequarter As Integer = -1
    Private drawflag As Boolean
    Private masterrectangles(6) As Rectangle
    ''' <summary>
    ''' While set, SetDay skips repainting so a batch of days repaints once on ResumeRefresh.
    ''' </summary>
    Private suspendrefreshflag As Boolean

    Private iscombobox As Boolean
    Private comboboxes() As SkinComboBox
    ''' <summary>
    ''' Gates mouse editing only. The comboboxes follow Enabled and EnableOptions instead.
    ''' </summary>
    Private isschedulerenabled As Boolean
    Private iscomboboxenabled(4) As Boolean

    ''' <summary>
    ''' In milliseconds. MouseClick multiplies it by 10000 to compare it with DateTime ticks (100 ns
    ''' each).
    ''' </summary>
    Private doubleclicktime As Long = SystemInformation.DoubleClickTime

    ''' <summary>
    ''' Tick time of the last double click. A click soon after it fills the whole week.
    ''' </summary>
    Private lastdoubleclickticks As Long

    Public Sub New()
        InitializeComponent()
        userinitialize()
    End Sub

    ''' <summary>
    ''' Disabling the control also clears every combobox selection and blocks mouse editing, because
    ''' both docker_MouseDown and tryautoselectday check enabledproperty.
    ''' </summary>
    Public Property Enabled As Boolean
        Get
            Return enabledproperty
        End Get
        Set(enable As Boolean)
            enabledproperty = enable

            isschedulerenabled = enable
            SComboBox1.Enabled = enable
            SComboBox2.Enabled = enable
            SComboBox3.Enabled = enable
            SComboBox4.Enabled = enable
            SComboBox5.Enabled = enable

            If enable = False Then
                SComboBox1.SelectedIndex = -1
                SComboBox2.SelectedIndex = -1
                SComboBox3.SelectedIndex = -1
                SComboBox4.SelectedIndex = -1
                SComboBox5.SelectedIndex = -1
            End If

            For index As Integer = 0 To UBound(iscomboboxenabled)
                iscomboboxenabled(index) = enable
            Next
        End Set
    End Property

    ''' <summary>
    ''' Toggles mouse editing of the grid without touching the option comboboxes.
    ''' </summary>
    Public Sub EnableScheduler(enable As Boolean)
        isschedulerenabled = enable
    End Sub

    ''' <summary>
    ''' Values map to options by position. Fewer than five leave the rest unchanged, and more than
    ''' five would run past the five-slot arrays. A disabled option also loses its selection.
    ''' </summary>
    Public Sub EnableOptions(ParamArray enable As Boolean())
        For index As Integer = 0 To UBound(enable)
            iscomboboxenabled(index) = enable(index)

            comboboxes(index).Enabled = enable(index)

            If enable(index) = False Then
                comboboxes(index).SelectedIndex = -1
            End If
        Next
    End Sub

    Public Sub ResetActiveOption()
        RadioButton1.Checked = True
    End Sub

    ''' <summary>
    ''' Precondition: textlabels needs at least one entry, since entry 0 is read before the bounds
    ''' checks. colors needs as many entries as textlabels. Items are appended, so calling this
    ''' again adds them a second time.
    ''' </summary>
    Public Sub Setup(daylabels() As String, textlabels() As List(Of String), colors() As Color, forcecombostyle As Boolean)
        drawdaylabels = daylabels
        ' Combo style applies to every option as soon as option 0 has more than one caption.
        ' Otherwise forcecombostyle decides. Example: {"On","Off"} for option 0 gives combo style.
        iscombobox = If(textlabels(0).Count > 1, True, forcecombostyle)

        ' Each block shows one option: a colour swatch and a captionless radio, then either a
        ' filled combobox on top or the first caption as the radio text. The five blocks differ
        ' only in their controls and index.
        If UBound(textlabels) >= 0 Then
            Label64.Visible = True
            Label64.BackColor = colors(0)
            RadioButton1.Text = ""
            RadioButton1.Visible = True

            If iscombobox = True Then
                For index As Integer = 0 To textlabels(0).Count - 1
                    SComboBox1.Properties.Items.Add(textlabels(0)(index))
                Next

                SComboBox1.Visible = True
                SComboBox1.BringToFront()

            Else
                RadioButton1.Text = textlabels(0)(0)
            End If
        End If

        If UBound(textlabels) >= 1 Then
            Label65.Visible = True
            Label65.BackColor = colors(1)
            RadioButton2.Text = ""
            RadioButton2.Visible = True

            If iscombobox = True Then
                For index As Integer = 0 To textlabels(1).Count - 1
                    SComboBox2.Properties.Items.Add(textlabels(1)(index))
                Next

                SComboBox2.Visible = True
                SComboBox2.BringToFront()

            Else
                RadioButton2.Text = textlabels(1)(0)
            End If
        End If

        If UBound(textlabels) >= 2 Then
            Label66.Visible = True
            Label66.BackColor = colors(2)
            RadioButton3.Text = ""
            RadioButton3.Visible = True

            If iscombobox = True Then
                For index As Integer = 0 To textlabels(2).Count - 1
                    SComboBox3.Properties.Items.Add(textlabels(2)(index))
                Next

                SComboBox3.Visible = True
                SComboBox3.BringToFront()

            Else
                RadioButton3.Text = textlabels(2)(0)
            End If
        End If

        If UBound(textlabels) >= 3 Then
            Label67.Visible = True
            Label67.BackColor = colors(3)
            RadioButton4.Text = ""
            RadioButton4.Visible = True

            If iscombobox = True Then
                For index As Integer = 0 To textlabels(3).Count - 1
                    SComboBox4.Properties.Items.Add(textlabels(3)(index))
                Next

                SComboBox4.Visible = True
                SComboBox4.BringToFront()

            Else
                RadioButton4.Text = textlabels(3)(0)
            End If
        End If

        If UBound(textlabels) >= 4 Then
            Label68.Visible = True
            Label68.BackColor = colors(4)
            RadioButton5.Text = ""
            RadioButton5.Visible = True

            If iscombobox = True Then
                For index As Integer = 0 To textlabels(4).Count - 1
                    SComboBox5.Properties.Items.Add(textlabels(4)(index))
                Next

                SComboBox5.Visible = True
                SComboBox5.BringToFront()

            Else
                RadioButton5.Text = textlabels(4)(0)
            End If
        End If

        infobutton.BringToFront()
    End Sub

    ''' <summary>
    ''' Out-of-range requests are ignored. A valueindex of -1 passes the count check (Count &lt; 0
    ''' is false) and clears the selection.
    ''' </summary>
    Public Sub SetComboIndex(controlindex As Integer, valueindex As Integer)
        If controlindex > UBound(comboboxes) Then
            Return
        End If

        With comboboxes(controlindex)
            If .Properties.Items.Count < valueindex + 1 Then
                Return
            End If

            .SelectedIndex = valueindex
        End With
    End Sub

    ''' <summary>
    ''' Returns -1 for a control index past the last combobox.
    ''' </summary>
    Public Function GetComboIndex(controlindex As Integer) As Integer
        If controlindex > UBound(comboboxes) Then
            Return -1
        End If

        Return comboboxes(controlindex).SelectedIndex
    End Function

    ''' <summary>
    ''' Example: day 2 reads cells 192 to 287. Each cell yields the index of the option whose colour
    ''' matches.
    ''' </summary>
    Public Function GetDay(day As Integer) As String
        Dim retval As String = ""
        Dim qstart As Integer = day * QCOUNT

        For indexquarter As Integer = qstart To qstart + QCOUNT - 1
            ' Cells whose colour matches no option come out as index 0.
            retval &= Converter.ToString(getindexforcolor(schedulecolors(indexquarter)))
        Next

        Return retval
    End Function

    ''' <summary>
    ''' dayschedule must hold at least 96 characters, or Substring throws. Each character becomes
    ''' the colour of the option with that index.
    ''' </summary>
    Public Sub SetDay(day As Integer, dayschedule As String)
        Dim qstart As Integer = day * QCOUNT

        For qindex As Integer = 0 To QCOUNT - 1
            Dim part As String = dayschedule.Substring(qindex, 1)
            schedulecolors(qstart + qindex) = getcolorforindex(Converter.ToInteger(part, True))
        Next

        If suspendrefreshflag = False Then
            docker.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' A flag rather than a counter: one ResumeRefresh ends any number of suspends.
    ''' </summary>
    Public Sub SuspendRefresh()
        suspendrefreshflag = True
    End Sub

    Public Sub ResumeRefresh()
        suspendrefreshflag = False
        docker.Refresh()
    End Sub

    ''' <summary>
    ''' Writes an all-"0" day seven times and repaints once at the end.
    ''' </summary>
    Public Sub Clear()
        SuspendRefresh()

        For index As Integer = 0 To 6
            SetDay(index, EMPTYSCHEDULE)
        Next

        ResumeRefresh()
    End Sub

    ''' <summary>
    ''' Skips base handling, and with it the SizeChanged event, until the handle exists.
    ''' OnHandleCreated replays it afterwards.
    ''' </summary>
    Protected Overrides Sub OnSizeChanged(e As EventArgs)
        If IsHandleCreated = False Then
            Return
        End If

        MyBase.OnSizeChanged(e)
    End Sub

    ''' <summary>
    ''' Layout is computed only here, so later resizes do not move the grid. At factor 1 the grid is
    ''' 768 px wide and 7*20 + 6*8 = 188 px tall.
    ''' </summary>
    Protected Overrides Sub OnHandleCreated(e As EventArgs)
        MyBase.OnHandleCreated(e)

        'total needed w = 8 pix * 96 = 768
        drawbarwidth = CInt(BARWIDTH * Skin.monitordpixfactor)
        drawbarheight = CInt(BARHEIGHT * Skin.monitordpiyfactor)
        drawbarspacer = CInt(BARSPACER * Skin.monitordpiyfactor)

        drawtotalwidth = drawbarwidth * QCOUNT
        drawtotalheight = (drawbarheight * 7) + (drawbarspacer * 6)

        ' Centres the grid horizontally. Example: Width 900 gives (900 - 768) \ 2 = 66.
        drawstartx = (Width - drawtotalwidth) \ 2
        drawstarty = CInt(TEXTYOFFSET * Skin.monitordpiyfactor)

        ' Row hit areas for each day. Row i starts i * (bar height + spacer) below drawstarty,
        ' matching where CustomPaint draws it.
        For index As Integer = 0 To 6
            masterrectangles(index) = New Rectangle(drawstartx, drawstarty + (index * (drawbarheight + drawbarspacer)), drawtotalwidth, drawbarheight)
        Next

        ' Runs the size handling that OnSizeChanged skipped before the handle existed.
        Me.OnSizeChanged(e)
    End Sub

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)

        ' Places the info button just below the grid, with its right edge 8 scaled pixels past the
        ' grid's right edge. It relies on the layout from OnHandleCreated.
        infobutton.Location = New Point(drawstartx + drawtotalwidth - infobutton.Width + CInt(8 * Skin.monitordpixfactor), drawstarty + drawtotalheight + CInt(8 * Skin.monitordpiyfactor))
    End Sub

    ''' <summary>
    ''' The custom cursor is applied only if it loaded in userinitialize.
    ''' </summary>
    Private Sub startdraw()
        If mycursor IsNot Nothing Then
            docker.Cursor = mycursor
        End If

        drawflag = True

        RaiseEvent Changed()
    End Sub

    ''' <summary>
    ''' Clearing the anchor lets the next drag choose a fresh start cell.
    ''' </summary>
    Private Sub stopdraw()
        docker.Cursor = Cursors.Default
        tiplabel.Hide()
        activequarter = -1
        drawflag = False
    End Sub

    ''' <summary>
    ''' Keeps the painting colour in step when Setup recolours option 0, which is the option
    ''' selected from construction.
    ''' </summary>
    Private Sub Label64_BackColorChanged(sender As Object, e As EventArgs) Handles Label64.BackColorChanged
        activecolor = Label64.BackColor
    End Sub

    ''' <summary>
    ''' Label tags hold option indexes 0 to 4. Clicking a swatch selects that option's radio unless
    ''' its combobox is disabled, even in radio style where the combobox is hidden.
    ''' </summary>
    Private Sub labelclickhandler(sender As Object, e As EventArgs) Handles _
        Label64.Click,
        Label65.Click,
        Label66.Click,
        Label67.Click,
        Label68.Click

        Dim index As Integer = CInt(CType(sender, Label).Tag)

        If comboboxes(index).Enabled = False Then
            Return
        End If

        Select Case index
            Case 0
                If RadioButton1.Checked = False Then
                    RadioButton1.Checked = True
                End If

            Case 1
                If RadioButton2.Checked = False Then
                    RadioButton2.Checked = True
                End If

            Case 2
                If RadioButton3.Checked = False Then
                    RadioButton3.Checked = True
                End If

            Case 3
                If RadioButton4.Checked = False Then
                    RadioButton4.Checked = True
                End If

            Case 4
                If RadioButton5.Checked = False Then
                    RadioButton5.Checked = True
                End If
        End Select
    End Sub

    Private Sub checkedchangedhandler(sender As Object, e As EventArgs) Handles _
        RadioButton1.CheckedChanged,
        RadioButton2.CheckedChanged,
        RadioButton3.CheckedChanged,
        RadioButton4.CheckedChanged,
        RadioButton5.CheckedChanged

        ' The handler does not test Checked, so it also runs for the radio being unchecked.
        ' activeindex ends on whichever event fires last.
        activeindex = CInt(CType(sender, SkinRadioButton).Tag)

        Select Case activeindex
            Case 0
                activecolor = Label64.BackColor
            Case 1
                activecolor = Label65.BackColor
            Case 2
                activecolor = Label66.BackColor
            Case 3
                activecolor = Label67.BackColor
            Case 4
                activecolor = Label68.BackColor
        End Select
    End Sub

    ''' <summary>
    ''' Gives the end time of a cell's quarter. Example: in-day quarter 5 gives hours = 6 \ 4 = 1
    ''' and minutes = (6 - 4) * 15 = 30, so "01 : 30". The last quarter, 95, gives "24 : 00".
    ''' </summary>
    Private Function gettimestring(labeltag As Integer) As String
        Dim currentday As Integer = labeltag \ QCOUNT
        Dim oddcount As Integer = labeltag - (currentday * QCOUNT)
        Dim hours As Integer = (oddcount + 1) \ 4
        Dim x As Integer = oddcount + 1 - (hours * 4)
        Dim minutes As Integer = x * 15

        Return hours.ToString.PadLeft(2, "0"c) & " : " & minutes.ToString.PadLeft(2, "0"c)
    End Function

    ''' <summary>
    ''' Compares colours by ARGB value in option order, so if two options share a colour, the lower
    ''' index wins. Any colour that matches no option, such as one painted before Setup recoloured
    ''' the labels, maps to 0.
    ''' </summary>
    Private Function getindexforcolor(itemcolor As Color) As Integer
        Dim retval As Integer

        If itemcolor.ToArgb = Label64.BackColor.ToArgb Then
            retval = 0
        ElseIf itemcolor.ToArgb = Label65.BackColor.ToArgb Then
            retval = 1
        ElseIf itemcolor.ToArgb = Label66.BackColor.ToArgb Then
            retval = 2
        ElseIf itemcolor.ToArgb = Label67.BackColor.ToArgb Then
            retval = 3
        ElseIf itemcolor.ToArgb = Label68.BackColor.ToArgb Then
            retval = 4
        Else
            retval = 0
        End If

        Return retval
    End Function

    ''' <summary>
    ''' Choose is 1-based, hence index + 1. An index outside 0 to 4 makes Choose return Nothing,
    ''' which becomes an empty Color.
    ''' </summary>
    Private Function getcolorforindex(index As Integer) As Color
        Dim retval As Color
        retval = Choose(index + 1, Label64.BackColor, Label65.BackColor, Label66.BackColor, Label67.BackColor, Label68.BackColor)

        Return retval
    End Function

    ''' <summary>
    ''' Combobox order defines the option index used by EnableOptions, SetComboIndex and
    ''' labelclickhandler.
    ''' </summary>
    Private Sub userinitialize()
        comboboxes = {SComboBox1, SComboBox2, SComboBox3, SComboBox4, SComboBox5}
        Try
            ' A cursor that fails to load is ignored, leaving mycursor as Nothing.
            mycursor = New Cursor(galvefen.cursorpath & "schedule.cur")
        Catch ex As Exception

        End Try

        activeindex = 0
        activecolor = Label64.BackColor

        ' Starts every cell with option 0's design-time colour.
        For index As Integer = 0 To MASTERCOUNT - 1
            schedulecolors(index) = activecolor
        Next
    End Sub

    ''' <summary>
    ''' Null-conditional, because the cursor may never have loaded.
    ''' </summary>
    Private Sub userdispose()
        mycursor?.Dispose()
    End Sub

    ''' <summary>
    ''' Pressing an option's combobox also makes that option the active painting colour.
    ''' </summary>
    Private Sub mousedownhandler(sender As Object, e As MouseEventArgs) Handles _
        SComboBox1.MouseDown,
        SComboBox2.MouseDown,
        SComboBox3.MouseDown,
        SComboBox4.MouseDown,
        SComboBox5.MouseDown

        Dim combo As SkinComboBox = CType(sender, SkinComboBox)

        If combo.Enabled = False Then
            Return
        End If

        Select Case CInt(combo.Tag)
            Case 0
                RadioButton1.Checked = True
            Case 1
                RadioButton2.Checked = True
            Case 2
                RadioButton3.Checked = True
            Case 3
                RadioButton4.Checked = True
            Case 4
                RadioButton5.Checked = True
        End Select
    End Sub

    ''' <summary>
    ''' Draws in three layers: day and hour labels, then the coloured cells, then hour lines drawn
    ''' on top of the cells.
    ''' </summary>
    Private Sub docker_CustomPaint(sender As Object, e As PaintEventArgs) Handles docker.CustomPaint
        e.Graphics.FillRectangle(Skin.skinfacepressbrush, ClientRectangle)

        'draw x back stuff
        Dim textformat As New StringFormat

        textformat.LineAlignment = StringAlignment.Center
        textformat.Alignment = StringAlignment.Near

        ' Day labels sit TEXTXOFFSET scaled pixels left of the grid and are vertically centred on
        ' each row.
        Dim textlocation As New Point(drawstartx - CInt(TEXTXOFFSET * Skin.monitordpixfactor), drawstarty + drawbarheight \ 2)
        Dim barbrush As SolidBrush
        Dim index As Integer

        For dindex As Integer = 0 To 6
            e.Graphics.DrawString(drawdaylabels(dindex), Font, Skin.skintextbrush, textlocation, textformat)
            textlocation.Offset(0, drawbarheight + drawbarspacer)
        Next

        textformat.LineAlignment = StringAlignment.Near
        textformat.Alignment = StringAlignment.Center
        textlocation = New Point(drawstartx, 0)

        ' Hour captions 00 to 23 at the top edge, each centred on an hour boundary four cells
        ' apart.
        For index0 As Integer = 0 To 23
            e.Graphics.DrawString(Format(index0, "00"), Font, Skin.skintextbrush, textlocation, textformat)
            textlocation.Offset(4 * drawbarwidth, 0)
        Next

        textformat.Dispose()

        'draw x data chunks
        barbrush = New SolidBrush(Color.Black)
        index = 0

        ' Visits cells in row-major order, so the running index equals row * 96 + col, matching
        ' the schedulecolors layout.
        For row As Integer = 0 To 6
            For col As Integer = 0 To QCOUNT - 1
                barbrush.Color = schedulecolors(index)
                e.Graphics.FillRectangle(barbrush, drawstartx + col * drawbarwidth, drawstarty + row * (drawbarheight + drawbarspacer), drawbarwidth, drawbarheight)
                index += 1
            Next
        Next

        barbrush.Dispose()

        'draw x front stuff
        Dim linepen As New Pen(Skin.KNOWNCOLORS.SKINFACEPRESSCOLOR)
        textlocation = New Point(drawstartx, 0)

        For index2 As Integer = 0 To 23
            e.Graphics.DrawLine(linepen, textlocation.X, drawstarty, textlocation.X, drawstarty + drawtotalheight)
            textlocation.Offset(4 * drawbarwidth, 0)
        Next

        linepen.Dispose()
    End Sub

    ''' <summary>
    ''' Only a press inside a day row starts a drag. A press in the spacer between rows does
    ''' nothing.
    ''' </summary>
    Private Sub docker_MouseDown(sender As Object, e As MouseEventArgs) Handles docker.MouseDown
        If enabledproperty = False OrElse isschedulerenabled = False Then
            Return
        End If

        Dim selectedday As Integer = -1

        For index As Integer = 0 To 6
            If masterrectangles(index).Contains(e.Location) = True Then
                selectedday = index
                Exit For
            End If
        Next

        If selectedday = -1 Then
            Return
        End If

        ' A right-button drag paints option 0's colour instead of the active option's.
        rightbuttonused = If(e.Button = MouseButtons.Right, True, False)

        startdraw()

        ' Paints the pressed cell at once rather than waiting for the first move.
        docker_MouseMove(docker, e)
    End Sub

    ''' <summary>
    ''' Each move fills every cell from the anchor to the current cell, inclusive, in absolute
    ''' order, so a drag across rows also covers the cells in between. Cells painted earlier in the
    ''' drag stay painted if the pointer moves back.
    ''' </summary>
    Private Sub docker_MouseMove(sender As Object, e As MouseEventArgs) Handles docker.MouseMove
        If drawflag = False Then
            Return
        End If

        Dim selectedday As Integer = -1

        For index As Integer = 0 To 6
            If masterrectangles(index).Contains(e.Location) = True Then
                selectedday = index
                Exit For
            End If
        Next

        ' Leaving the rows hides the tip but keeps the drag and its anchor alive.
        If selectedday = -1 Then
            tiplabel.Hide()

            Return
        End If

        ' The hit test above confines X to the grid, so this gives 0 to 95 before it is turned
        ' into an absolute index.
        Dim quarter As Integer = (e.Location.X - drawstartx) \ drawbarwidth

        quarter = selectedday * QCOUNT + quarter

        If activequarter = -1 Then
            activequarter = quarter
        End If

        ' Places the tip above the row at the left edge of the hovered cell.
        Dim labelpoint As New Point(drawstartx + ((quarter - selectedday * QCOUNT) * drawbarwidth), masterrectangles(selectedday).Top)

        labelpoint.Offset(1, 0 - tiplabel.Height - 2)

        tiplabel.Location = labelpoint
        tiplabel.Text = gettimestring(quarter)
        tiplabel.Visible = True

        Dim usecolor As Color

        If rightbuttonused = True Then
            usecolor = Label64.BackColor
        Else
            usecolor = activecolor
        End If

        Dim increment As Integer

        ' Example: anchor 10 (Monday) with the pointer at Tuesday quarter 2 (absolute 98) fills
        ' cells 10 to 98 with step 1. Going back to 4 fills 10 down to 4.
        If quarter >= activequarter Then
            increment = 1
        Else
            increment = -1
        End If

        For index As Integer = activequarter To quarter Step increment
            schedulecolors(index) = usecolor
        Next

        docker.Refresh()
    End Sub

    ''' <summary>
    ''' Ends the drag only if one started, so releases after presses outside the rows are ignored.
    ''' </summary>
    Private Sub docker_MouseUp(sender As Object, e As MouseEventArgs) Handles docker.MouseUp
        If drawflag = False Then
            Return
        End If

        stopdraw()
    End Sub

    Private Sub docker_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles docker.MouseDoubleClick
        lastdoubleclickticks = Now.Ticks

        tryautoselectday(e, False)
    End Sub

    ''' <summary>
    ''' A single click within the system double-click time after a double click fills the whole
    ''' week. A clock reading earlier than the stored one is ignored.
    ''' </summary>
    Private Sub docker_MouseClick(sender As Object, e As MouseEventArgs) Handles docker.MouseClick
        Dim clickticks As Long = Now.Ticks

        If clickticks < lastdoubleclickticks OrElse clickticks - lastdoubleclickticks > doubleclicktime * 10000 Then
            Return
        End If

        tryautoselectday(e, True)
    End Sub

    ''' <summary>
    ''' Fills one day row (96 cells) or, when all is set, all 672 cells. The right button paints
    ''' option 0's colour, as when dragging.
    ''' </summary>
    Private Sub tryautoselectday(e As MouseEventArgs, all As Boolean)
        If enabledproperty = False OrElse isschedulerenabled = False Then
            Return
        End If

        Dim selectedday As Integer = -1

        For index As Integer = 0 To 6
            If masterrectangles(index).Contains(e.Location) = True Then
                selectedday = index
                Exit For
            End If
        Next

        If selectedday = -1 Then
            Return
        End If

        Dim usecolor As Color

        If e.Button = MouseButtons.Right Then
            usecolor = Label64.BackColor
        Else
            usecolor = activecolor
        End If

        Dim startindex As Integer
        Dim count As Integer

        If all = True Then
            startindex = 0
            count = MASTERCOUNT
        Else
            startindex = selectedday * QCOUNT
            count = QCOUNT
        End If

        For index As Integer = startindex To startindex + count - 1
            schedulecolors(index) = usecolor
        Next

        docker.Refresh()
    End Sub

    ''' <summary>
    ''' Shows an information message, owned by the hosting form, with text from
    ''' galvefen.GetText("ucScheduler", 1).
    ''' </summary>
    Private Sub infobutton_Click(sender As Object, e As EventArgs) Handles infobutton.Click
        galvefen.MsgBox2(FindForm, galvefen.GetText("ucScheduler", 1), MsgBoxStyle.Information, galvefen.msgboxtitle, CType(0, MsgBoxResult), False)
    End Sub
End Class
