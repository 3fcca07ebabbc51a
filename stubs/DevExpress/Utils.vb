' Stands in for DevExpress (DevExpress.Utils, DevExpress.Data): appearances, formats, mouse
' arguments and the small shared types the grid, tree and editors use.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms

Namespace Utils

  Public Enum DefaultBoolean
    [True]
    [False]
    [Default]
  End Enum

  Public Enum HorzAlignment
    [Default]
    Near
    Center
    Far
  End Enum

  Public Enum VertAlignment
    [Default]
    Top
    Center
    Bottom
  End Enum

  Public Enum FormatType
    None
    Numeric
    DateTime
    Custom
  End Enum

  Public Enum EditorShowMode
    [Default]
    MouseDown
    MouseUp
    Click
    MouseDownFocused
  End Enum

  Public Class FormatInfo
    Public Property FormatType As FormatType
    Public Property FormatString As String = ""

    Public Function GetDisplayText(value As Object) As String
      If value Is Nothing OrElse IsDBNull(value) Then Return ""
      If FormatType <> FormatType.None AndAlso FormatString <> "" AndAlso TypeOf value Is IFormattable Then
        Return DirectCast(value, IFormattable).ToString(FormatString, Nothing)
      End If
      Return Convert.ToString(value)
    End Function
  End Class

  Public Class AppearanceOptions
    Public Property UseBackColor As Boolean
    Public Property UseForeColor As Boolean
    Public Property UseFont As Boolean
    Public Property UseTextOptions As Boolean
  End Class

  Public Class TextOptions
    Friend owner As AppearanceObject
    Private h As HorzAlignment
    Private v As VertAlignment

    Public Property HAlignment As HorzAlignment
      Get
        Return h
      End Get
      Set(value As HorzAlignment)
        h = value
        owner?.changedcore()
      End Set
    End Property

    Public Property VAlignment As VertAlignment
      Get
        Return v
      End Get
      Set(value As VertAlignment)
        v = value
        owner?.changedcore()
      End Set
    End Property
  End Class

  ''' <summary>
  ''' Colours, font and text alignment of one painted element. Setting a value also sets its
  ''' Use flag, so the value wins over the defaults when appearances are combined.
  ''' </summary>
  Public Class AppearanceObject
    Public Event Changed As EventHandler
    Private back, fore As Color
    Private fontcore As Font
    Public ReadOnly Property Options As New AppearanceOptions
    Public ReadOnly Property TextOptions As New TextOptions

    Public Sub New()
      TextOptions.owner = Me
    End Sub

    Public Property BackColor As Color
      Get
        Return back
      End Get
      Set(value As Color)
        back = value
        Options.UseBackColor = Not value.IsEmpty
        changedcore()
      End Set
    End Property

    Public Property ForeColor As Color
      Get
        Return fore
      End Get
      Set(value As Color)
        fore = value
        Options.UseForeColor = Not value.IsEmpty
        changedcore()
      End Set
    End Property

    Public Property Font As Font
      Get
        Return If(fontcore, Control.DefaultFont)
      End Get
      Set(value As Font)
        fontcore = value
        Options.UseFont = value IsNot Nothing
        changedcore()
      End Set
    End Property

    Friend Sub changedcore()
      RaiseEvent Changed(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Builds one appearance from a list ordered by priority: each value comes from the first
    ''' entry whose Use flag is set.
    ''' </summary>
    Public Shared Function Combine(ParamArray list() As AppearanceObject) As AppearanceObject
      Dim result As New AppearanceObject
      For Each a As AppearanceObject In list
        If a Is Nothing Then Continue For
        If Not result.Options.UseBackColor AndAlso a.Options.UseBackColor Then result.BackColor = a.back
        If Not result.Options.UseForeColor AndAlso a.Options.UseForeColor Then result.ForeColor = a.fore
        If Not result.Options.UseFont AndAlso a.Options.UseFont Then result.Font = a.fontcore
        If Not result.Options.UseTextOptions AndAlso a.Options.UseTextOptions Then
          result.TextOptions.HAlignment = a.TextOptions.HAlignment
          result.TextOptions.VAlignment = a.TextOptions.VAlignment
          result.Options.UseTextOptions = True
        End If
      Next
      Return result
    End Function

    Public Function GetStringFormat() As StringFormat
      ' DevExpress's TextOptions also has WordWrap and Trimming settings that the string format
      ' follows; this TextOptions has only the two alignments, so wrapping here is always off and
      ' trimming always uses an ellipsis.
      Dim format As New StringFormat(StringFormatFlags.NoWrap) With {.Trimming = StringTrimming.EllipsisCharacter}
      Select Case TextOptions.HAlignment
        Case HorzAlignment.Center : format.Alignment = StringAlignment.Center
        Case HorzAlignment.Far : format.Alignment = StringAlignment.Far
      End Select
      Select Case TextOptions.VAlignment
        Case VertAlignment.Top : format.LineAlignment = StringAlignment.Near
        Case VertAlignment.Bottom : format.LineAlignment = StringAlignment.Far
        Case Else : format.LineAlignment = StringAlignment.Center
      End Select
      Return format
    End Function

    Public Sub DrawString(cache As Drawing.GraphicsCache, text As String, bounds As Rectangle)
      Using format As StringFormat = GetStringFormat(), brush As New SolidBrush(If(Options.UseForeColor, fore, SystemColors.ControlText))
        cache.Graphics.DrawString(text, Font, brush, bounds, format)
      End Using
    End Sub
  End Class

  ''' <summary>
  ''' Mouse arguments with a Handled flag: a handler that sets it stops the control's own
  ''' processing of the press.
  ''' </summary>
  Public Class DXMouseEventArgs
    Inherits MouseEventArgs
    Public Property Handled As Boolean

    Public Sub New(button As MouseButtons, clicks As Integer, x As Integer, y As Integer, delta As Integer)
      MyBase.New(button, clicks, x, y, delta)
    End Sub

    Public Shared Function GetMouseArgs(e As MouseEventArgs) As DXMouseEventArgs
      Dim args As DXMouseEventArgs = TryCast(e, DXMouseEventArgs)
      If args IsNot Nothing Then Return args
      Return New DXMouseEventArgs(e.Button, e.Clicks, e.X, e.Y, e.Delta)
    End Function
  End Class

End Namespace

Namespace Utils.Win
  Public Interface IPopupControl
    ReadOnly Property PopupWindow As Control
  End Interface
End Namespace

Namespace Utils.Drawing

  ''' <summary>
  ''' Unlike DevExpress's GraphicsCache, which is disposable and reuses its brushes, this one is not
  ''' IDisposable and keeps no brushes: each FillRectangle by colour makes a new brush and disposes
  ''' of it.
  ''' </summary>
  Public Class GraphicsCache
    Public ReadOnly Property Graphics As Graphics

    Public Sub New(graphics As Graphics)
      Me.Graphics = graphics
    End Sub

    Public Sub FillRectangle(brush As Brush, bounds As Rectangle)
      Graphics.FillRectangle(brush, bounds)
    End Sub

    Public Sub FillRectangle(color As Color, bounds As Rectangle)
      Using brush As New SolidBrush(color)
        Graphics.FillRectangle(brush, bounds)
      End Using
    End Sub
  End Class

  Public Class ObjectInfoArgs
    Public Property Bounds As Rectangle
    Public Property Cache As GraphicsCache
  End Class

  Public MustInherit Class ObjectPainter
    Public MustOverride Sub Draw(info As ObjectInfoArgs)

    Public Shared Sub DrawObject(cache As GraphicsCache, painter As ObjectPainter, info As ObjectInfoArgs)
      info.Cache = cache
      painter.Draw(info)
    End Sub
  End Class

  Public Class DrawElementInfo
    Public Property Visible As Boolean = True
    Public Property ElementPainter As ObjectPainter
    Public Property ElementInfo As ObjectInfoArgs

    Public Sub New(painter As ObjectPainter, info As ObjectInfoArgs)
      ElementPainter = painter
      ElementInfo = info
    End Sub
  End Class

  ''' <summary>
  ''' Draws the sort arrow of a column header: up for ascending, down for descending.
  ''' </summary>
  Public Class SortGlyphPainter
    Inherits ObjectPainter
    Public Property Descending As Boolean
    Public Property Color As Color = SystemColors.ControlText

    Public Overrides Sub Draw(info As ObjectInfoArgs)
      Dim r As Rectangle = info.Bounds
      Dim cx As Integer = r.X + r.Width \ 2, cy As Integer = r.Y + r.Height \ 2
      Dim points() As Point
      If Descending Then
        points = {New Point(cx - 4, cy - 2), New Point(cx + 4, cy - 2), New Point(cx, cy + 2)}
      Else
        points = {New Point(cx - 4, cy + 2), New Point(cx + 4, cy + 2), New Point(cx, cy - 2)}
      End If
      Using brush As New SolidBrush(Color)
        info.Cache.Graphics.FillPolygon(brush, points)
      End Using
    End Sub
  End Class

End Namespace

Namespace Data

  Public Enum ColumnSortOrder
    None
    Ascending
    Descending
  End Enum

  Public Class SelectionChangedEventArgs
    Inherits EventArgs
    Public ReadOnly Property Action As CollectionChangeAction
    Public ReadOnly Property ControllerRow As Integer

    Public Sub New(action As CollectionChangeAction, controllerrow As Integer)
      Me.Action = action
      Me.ControllerRow = controllerrow
    End Sub
  End Class

End Namespace
