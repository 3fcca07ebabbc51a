' Stands in for DevExpress (DevExpress.XtraGrid): the grid control, its columns, the event
' arguments and the hit and view information of the grid view.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms
Imports DevExpress.Data
Imports DevExpress.Utils
Imports DevExpress.Utils.Drawing
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo

Namespace XtraGrid

  ''' <summary>
  ''' The control that hosts the main view: it passes painting, mouse, keyboard and size
  ''' changes to the view, which draws the rows of DataSource itself.
  ''' </summary>
  Public Class GridControl
    Inherits Control
    Implements ISupportInitialize
    Private mainviewcore As BaseView
    Private datasourcecore As Object
    Public ReadOnly Property ViewCollection As New ViewRepositoryCollection

    Public Sub New()
      SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw Or ControlStyles.Selectable, True)
    End Sub

    Public Property MainView As BaseView
      Get
        Return mainviewcore
      End Get
      Set(value As BaseView)
        mainviewcore = value
        If value IsNot Nothing AndAlso value.GridControl IsNot Me Then value.GridControl = Me
        view?.bind()
        Invalidate()
      End Set
    End Property

    Public Property DataSource As Object
      Get
        Return datasourcecore
      End Get
      Set(value As Object)
        datasourcecore = value
        ' Only a DataView or a DataTable gives rows in this stub. Any other source, such as a list
        ' or a BindingSource, leaves the view empty here, while DevExpress binds such sources too.
        view?.bind()
      End Set
    End Property

    Private ReadOnly Property view As GridView
      Get
        Return TryCast(mainviewcore, GridView)
      End Get
    End Property

    Protected Overrides Function IsInputKey(keydata As Keys) As Boolean
      Select Case keydata And Keys.KeyCode
        Case Keys.Up, Keys.Down, Keys.Left, Keys.Right, Keys.PageUp, Keys.PageDown, Keys.Home, Keys.End
          Return True
      End Select
      Return MyBase.IsInputKey(keydata)
    End Function

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
      If view Is Nothing Then e.Graphics.Clear(SystemColors.Window) Else view.draw(e.Graphics)
      MyBase.OnPaint(e)
    End Sub

    Protected Overrides Sub OnSizeChanged(e As EventArgs)
      MyBase.OnSizeChanged(e)
      view?.LayoutChanged()
    End Sub

    Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
      MyBase.OnMouseDown(e)
      view?.domousedown(e)
    End Sub

    Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
      MyBase.OnMouseUp(e)
      view?.domouseup(e)
    End Sub

    Protected Overrides Sub OnMouseMove(e As MouseEventArgs)
      MyBase.OnMouseMove(e)
      view?.domousemove(e)
    End Sub

    Protected Overrides Sub OnMouseWheel(e As MouseEventArgs)
      MyBase.OnMouseWheel(e)
      view?.scrollby(-Math.Sign(e.Delta) * 3)
    End Sub

    Protected Overrides Sub OnMouseLeave(e As EventArgs)
      MyBase.OnMouseLeave(e)
      view?.passevent("MouseLeave", e)
    End Sub

    Protected Overrides Sub OnClick(e As EventArgs)
      MyBase.OnClick(e)
      view?.passevent("Click", e)
    End Sub

    Protected Overrides Sub OnDoubleClick(e As EventArgs)
      MyBase.OnDoubleClick(e)
      view?.passevent("DoubleClick", e)
    End Sub

    Protected Overrides Sub OnGotFocus(e As EventArgs)
      MyBase.OnGotFocus(e)
      Invalidate()
      view?.passevent("GotFocus", e)
    End Sub

    Protected Overrides Sub OnLostFocus(e As EventArgs)
      MyBase.OnLostFocus(e)
      Invalidate()
      view?.passevent("LostFocus", e)
    End Sub

    Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
      MyBase.OnKeyDown(e)
      view?.dokeydown(e)
    End Sub

    ''' <summary>
    ''' This is empty in this stub, so layout changes made before EndInit take effect at once, while
    ''' DevExpress defers them until EndInit.
    ''' </summary>
    Public Sub BeginInit() Implements ISupportInitialize.BeginInit
    End Sub

    Public Sub EndInit() Implements ISupportInitialize.EndInit
      view?.LayoutChanged()
    End Sub
  End Class

  Public Class ViewRepositoryCollection
    Inherits Collection(Of BaseView)

    Public Sub AddRange(views() As BaseView)
      For Each v As BaseView In views
        Add(v)
      Next
    End Sub
  End Class

End Namespace

Namespace XtraGrid.Columns

  Public Enum FixedStyle
    None
    Left
    Right
  End Enum

  Public Class OptionsColumn
    Public Property AllowEdit As Boolean = True
    Public Property [ReadOnly] As Boolean
    Public Property FixedWidth As Boolean
    Public Property AllowSort As Boolean = True
  End Class

  ''' <summary>
  ''' A column of the grid view, bound to the data column FieldName. The absolute index is the
  ''' position in the view's Columns; the visible position follows VisibleIndex.
  ''' </summary>
  Public Class GridColumn
    Inherits Component
    Friend view As GridView
    Friend sortordercore As ColumnSortOrder
    Friend sortindexcore As Integer = -1
    Private visibleindexcore As Integer = -1
    Private defaultedit As RepositoryItem
    Public Property Name As String = ""
    Public Property Caption As String = ""
    Public Property FieldName As String = ""
    Public Property Tag As Object
    Public Property Width As Integer = 75
    Public Property MinWidth As Integer = 20
    Public Property MaxWidth As Integer
    ''' <summary>
    ''' This is an auto-property here, so setting it triggers no layout. A column made visible
    ''' without a VisibleIndex keeps -1 and is placed after the indexed columns on the next layout.
    ''' DevExpress instead gives the column a visible position and refreshes the view at once.
    ''' </summary>
    Public Property Visible As Boolean
    Public Property Fixed As FixedStyle
    Public Property ColumnEdit As RepositoryItem
    Public ReadOnly Property AppearanceCell As New AppearanceObject
    Public ReadOnly Property AppearanceHeader As New AppearanceObject
    Public ReadOnly Property DisplayFormat As New FormatInfo
    Public ReadOnly Property OptionsColumn As New OptionsColumn

    Public Property VisibleIndex As Integer
      Get
        Return If(Visible, visibleindexcore, -1)
      End Get
      Set(value As Integer)
        ' Only this column's index changes here. The other columns keep theirs, and equal indices
        ' fall back to the position in Columns. DevExpress renumbers the other visible columns to
        ' make room.
        visibleindexcore = value
        Visible = value >= 0
        view?.LayoutChanged()
      End Set
    End Property

    Friend ReadOnly Property sortposition As Integer
      Get
        Return visibleindexcore
      End Get
    End Property

    Public ReadOnly Property RealColumnEdit As RepositoryItem
      Get
        If ColumnEdit IsNot Nothing Then Return ColumnEdit
        If defaultedit Is Nothing Then defaultedit = New RepositoryItemTextEdit
        Return defaultedit
      End Get
    End Property

    Public ReadOnly Property AbsoluteIndex As Integer
      Get
        Return If(view Is Nothing, -1, view.Columns.IndexOf(Me))
      End Get
    End Property

    Public ReadOnly Property ColumnType As Type
      Get
        Dim table As DataTable = view?.boundtable
        If table Is Nothing OrElse Not table.Columns.Contains(FieldName) Then Return GetType(Object)
        Return table.Columns(FieldName).DataType
      End Get
    End Property

    Public Property SortOrder As ColumnSortOrder
      Get
        Return sortordercore
      End Get
      Set(value As ColumnSortOrder)
        If view Is Nothing Then
          sortordercore = value
        Else
          view.setsort(Me, value, True)
        End If
      End Set
    End Property

    Public ReadOnly Property SortIndex As Integer
      Get
        Return sortindexcore
      End Get
    End Property

    Friend Function GetDisplayText(value As Object) As String
      Return DisplayFormat.GetDisplayText(value)
    End Function
  End Class

  Public Class GridColumnCollection
    Inherits Collection(Of GridColumn)
    Private ReadOnly view As GridView

    Friend Sub New(view As GridView)
      Me.view = view
    End Sub

    Public Sub AddRange(columns() As GridColumn)
      For Each column As GridColumn In columns
        Add(column)
      Next
    End Sub

    Protected Overrides Sub InsertItem(index As Integer, item As GridColumn)
      MyBase.InsertItem(index, item)
      item.view = view
      If item.sortordercore <> ColumnSortOrder.None Then view.setsort(item, item.sortordercore, False)
      view.LayoutChanged()
    End Sub

    Protected Overrides Sub RemoveItem(index As Integer)
      view.setsort(Me(index), ColumnSortOrder.None, False)
      Me(index).view = Nothing
      MyBase.RemoveItem(index)
      view.LayoutChanged()
    End Sub

    Protected Overrides Sub ClearItems()
      For Each column As GridColumn In Me
        column.view = Nothing
        column.sortindexcore = -1
      Next
      MyBase.ClearItems()
      view.LayoutChanged()
    End Sub
  End Class

End Namespace

Namespace XtraGrid.Drawing

  Public Class GridColumnInfoArgs
    Inherits ObjectInfoArgs
    Public Property Column As GridColumn
    Public Property Caption As String = ""
    Public Property CaptionRect As Rectangle
    Public ReadOnly Property InnerElements As New List(Of DrawElementInfo)
  End Class

End Namespace

Namespace XtraGrid.Views.Base

  ''' <summary>
  ''' Base of the views: a component bound to a grid control.
  ''' </summary>
  Public MustInherit Class BaseView
    Inherits Component
    Implements ISupportInitialize
    Private gridcontrolcore As GridControl
    Public Property Name As String = ""
    Public Property BorderStyle As XtraEditors.Controls.BorderStyles = XtraEditors.Controls.BorderStyles.Default

    Public Property GridControl As GridControl
      Get
        Return gridcontrolcore
      End Get
      Set(value As GridControl)
        gridcontrolcore = value
        If value IsNot Nothing AndAlso value.MainView Is Nothing Then value.MainView = Me
      End Set
    End Property

    Public Sub Invalidate()
      gridcontrolcore?.Invalidate()
    End Sub

    Public Overridable Sub LayoutChanged()
      Invalidate()
    End Sub

    Public Sub BeginInit() Implements ISupportInitialize.BeginInit
    End Sub

    Public Sub EndInit() Implements ISupportInitialize.EndInit
      LayoutChanged()
    End Sub
  End Class

  ''' <summary>
  ''' Arguments of a custom draw event: setting Handled skips the default painting, which
  ''' DefaultDraw runs at once.
  ''' </summary>
  Public Class CustomDrawEventArgs
    Inherits EventArgs
    Private ReadOnly defaultdrawer As Action(Of CustomDrawEventArgs)
    Public ReadOnly Property Cache As GraphicsCache
    Public ReadOnly Property Bounds As Rectangle
    Public Property Appearance As AppearanceObject
    Public Property Handled As Boolean

    Friend Sub New(cache As GraphicsCache, bounds As Rectangle, appearance As AppearanceObject, defaultdrawer As Action(Of CustomDrawEventArgs))
      Me.Cache = cache
      Me.Bounds = bounds
      Me.Appearance = appearance
      Me.defaultdrawer = defaultdrawer
    End Sub

    Public ReadOnly Property Graphics As Graphics
      Get
        Return Cache.Graphics
      End Get
    End Property

    Public Sub DefaultDraw()
      If Handled Then Return
      defaultdrawer(Me)
      Handled = True
    End Sub
  End Class

  Public Class RowCellCustomDrawEventArgs
    Inherits CustomDrawEventArgs
    Public ReadOnly Property RowHandle As Integer
    Public ReadOnly Property Column As GridColumn
    Public ReadOnly Property CellValue As Object
    Public Property DisplayText As String

    Friend Sub New(cache As GraphicsCache, bounds As Rectangle, appearance As AppearanceObject, rowhandle As Integer, column As GridColumn, cellvalue As Object, displaytext As String, defaultdrawer As Action(Of CustomDrawEventArgs))
      MyBase.New(cache, bounds, appearance, defaultdrawer)
      Me.RowHandle = rowhandle
      Me.Column = column
      Me.CellValue = cellvalue
      Me.DisplayText = displaytext
    End Sub
  End Class

  Public Class FocusedRowChangedEventArgs
    Inherits EventArgs
    Public ReadOnly Property PrevFocusedRowHandle As Integer
    Public ReadOnly Property FocusedRowHandle As Integer

    Public Sub New(prevfocusedrowhandle As Integer, focusedrowhandle As Integer)
      Me.PrevFocusedRowHandle = prevfocusedrowhandle
      Me.FocusedRowHandle = focusedrowhandle
    End Sub
  End Class

End Namespace

Namespace XtraGrid.Views.Grid

  Public Enum DrawFocusRectStyle
    [Default]
    None
    CellFocus
    RowFocus
  End Enum

  Public Enum GridMenuType
    User
    Column
    Row
  End Enum

  Public Class ColumnHeaderCustomDrawEventArgs
    Inherits CustomDrawEventArgs
    Public ReadOnly Property Column As GridColumn
    Public ReadOnly Property Info As XtraGrid.Drawing.GridColumnInfoArgs

    Friend Sub New(cache As GraphicsCache, info As XtraGrid.Drawing.GridColumnInfoArgs, appearance As AppearanceObject, defaultdrawer As Action(Of CustomDrawEventArgs))
      MyBase.New(cache, info.Bounds, appearance, defaultdrawer)
      Me.Column = info.Column
      Me.Info = info
    End Sub
  End Class

  Public Class RowClickEventArgs
    Inherits DXMouseEventArgs
    Public ReadOnly Property RowHandle As Integer
    Public ReadOnly Property HitInfo As GridHitInfo

    Public Sub New(e As MouseEventArgs, hitinfo As GridHitInfo)
      MyBase.New(e.Button, e.Clicks, e.X, e.Y, e.Delta)
      Me.HitInfo = hitinfo
      RowHandle = hitinfo.RowHandle
    End Sub
  End Class

  Public Class RowCellClickEventArgs
    Inherits MouseEventArgs
    Public ReadOnly Property RowHandle As Integer
    Public ReadOnly Property Column As GridColumn
    Public ReadOnly Property CellValue As Object

    Public Sub New(e As MouseEventArgs, rowhandle As Integer, column As GridColumn, cellvalue As Object)
      MyBase.New(e.Button, e.Clicks, e.X, e.Y, e.Delta)
      Me.RowHandle = rowhandle
      Me.Column = column
      Me.CellValue = cellvalue
    End Sub
  End Class

  Public Class PopupMenuShowingEventArgs
    Inherits EventArgs
    Public Property Allow As Boolean = True
    Public ReadOnly Property MenuType As GridMenuType
    Public ReadOnly Property HitInfo As GridHitInfo
    Public Property Menu As ContextMenuStrip

    Public Sub New(menutype As GridMenuType, hitinfo As GridHitInfo, menu As ContextMenuStrip)
      Me.MenuType = menutype
      Me.HitInfo = hitinfo
      Me.Menu = menu
    End Sub
  End Class

  Public Class GridOptionsView
    Public Property ShowVerticalLines As DefaultBoolean = DefaultBoolean.Default
    Public Property ShowHorizontalLines As DefaultBoolean = DefaultBoolean.Default
    Public Property EnableAppearanceEvenRow As Boolean
    ''' <summary>
    ''' ShowGroupPanel and ShowIndicator are stored but never read, so this stub draws neither a
    ''' group panel nor a row indicator. DevExpress shows both by default.
    ''' </summary>
    Public Property ShowGroupPanel As Boolean = True
    Public Property ShowIndicator As Boolean = True
    Public Property ShowColumnHeaders As Boolean = True
  End Class

  Public Class GridOptionsSelection
    Public Property MultiSelect As Boolean
    Public Property EnableAppearanceFocusedCell As Boolean = True
    Public Property EnableAppearanceHideSelection As Boolean = True
  End Class

  Public Class GridOptionsBehavior
    Public Property Editable As Boolean = True
    Public Property [ReadOnly] As Boolean
    Public Property EditorShowMode As EditorShowMode
  End Class

  Public Class GridOptionsCustomization
    ''' <summary>
    ''' AllowColumnMoving, AllowFilter and AllowGroup are never read. The stub has no header
    ''' dragging, filtering or grouping at all, which DevExpress offers while these are on.
    ''' </summary>
    Public Property AllowColumnMoving As Boolean = True
    Public Property AllowFilter As Boolean = True
    Public Property AllowGroup As Boolean = True
    Public Property AllowSort As Boolean = True
  End Class

  Public Class GridOptionsFind
    Public Property ShowFindButton As Boolean = True
    Public Property ShowClearButton As Boolean = True
  End Class

  Public Class GridViewAppearances
    Public ReadOnly Property Empty As New AppearanceObject
    Public ReadOnly Property Row As New AppearanceObject
    Public ReadOnly Property EvenRow As New AppearanceObject
    Public ReadOnly Property SelectedRow As New AppearanceObject
    Public ReadOnly Property FocusedRow As New AppearanceObject
    Public ReadOnly Property FocusedCell As New AppearanceObject
    Public ReadOnly Property HideSelectionRow As New AppearanceObject
    Public ReadOnly Property HeaderPanel As New AppearanceObject
    Public ReadOnly Property FixedLine As New AppearanceObject
    Public ReadOnly Property HorzLine As New AppearanceObject
    Public ReadOnly Property VertLine As New AppearanceObject
    Public ReadOnly Property ViewCaption As New AppearanceObject

    Friend Shared Function Combine(a As GridViewAppearances, b As GridViewAppearances) As GridViewAppearances
      Dim result As New GridViewAppearances
      For Each p As Reflection.PropertyInfo In GetType(GridViewAppearances).GetProperties()
        Dim target As AppearanceObject = DirectCast(p.GetValue(result), AppearanceObject)
        Dim source As AppearanceObject = AppearanceObject.Combine(DirectCast(p.GetValue(a), AppearanceObject), DirectCast(p.GetValue(b), AppearanceObject))
        If source.Options.UseBackColor Then target.BackColor = source.BackColor
        If source.Options.UseForeColor Then target.ForeColor = source.ForeColor
        If source.Options.UseFont Then target.Font = source.Font
        If source.Options.UseTextOptions Then
          target.TextOptions.HAlignment = source.TextOptions.HAlignment
          target.TextOptions.VAlignment = source.TextOptions.VAlignment
          target.Options.UseTextOptions = True
        End If
      Next
      Return result
    End Function
  End Class

End Namespace

Namespace XtraGrid.Views.Grid.ViewInfo

  Public Enum GridHitTest
    None
    Column
    ColumnPanel
    RowCell
    Row
    EmptyRow
    FindPanel
  End Enum

  Public Class GridHitInfo
    Public Property HitTest As GridHitTest
    Public Property HitPoint As Point
    Public Property RowHandle As Integer = Integer.MinValue
    Public Property Column As GridColumn

    Public ReadOnly Property InRow As Boolean
      Get
        Return HitTest = GridHitTest.RowCell OrElse HitTest = GridHitTest.Row
      End Get
    End Property

    Public ReadOnly Property InRowCell As Boolean
      Get
        Return HitTest = GridHitTest.RowCell
      End Get
    End Property

    Public ReadOnly Property InDataRow As Boolean
      Get
        Return InRow AndAlso RowHandle >= 0
      End Get
    End Property

    Public ReadOnly Property InColumn As Boolean
      Get
        Return HitTest = GridHitTest.Column
      End Get
    End Property

    Public ReadOnly Property InColumnPanel As Boolean
      Get
        Return HitTest = GridHitTest.Column OrElse HitTest = GridHitTest.ColumnPanel
      End Get
    End Property
  End Class

  Public Class GridViewRects
    Public Property Bounds As Rectangle
    Public Property FindPanel As Rectangle
    Public Property ColumnPanel As Rectangle
    Public Property ColumnPanelActual As Rectangle
    Public Property Rows As Rectangle
  End Class

  Public Class GridViewInfo
    Public ReadOnly Property ViewRects As New GridViewRects
  End Class

End Namespace
