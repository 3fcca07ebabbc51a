<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class MainEventGrid
    Inherits atsskin.SkinUserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.EventGridControl = New DevExpress.XtraGrid.GridControl()
        Me.eventgrid = New atsskin.SkinGridView()
        Me.eventcolumn1 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.eventcolumn2 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.eventcolumn3 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.eventcolumn4 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.eventcolumn5 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.eventcolumn6 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.eventcolumn7 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.eventcolumn8 = New DevExpress.XtraGrid.Columns.GridColumn()
        CType(Me.EventGridControl, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.eventgrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'EventGridControl
        '
        Me.EventGridControl.Location = New System.Drawing.Point(0, 0)
        Me.EventGridControl.MainView = Me.eventgrid
        Me.EventGridControl.Name = "EventGridControl"
        Me.EventGridControl.Size = New System.Drawing.Size(992, 260)
        Me.EventGridControl.TabIndex = 0
        Me.EventGridControl.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.eventgrid})
        '
        'eventgrid
        '
        Me.eventgrid.ColumnPanelRowHeight = 32
        Me.eventgrid.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.eventcolumn1, Me.eventcolumn2, Me.eventcolumn3, Me.eventcolumn4, Me.eventcolumn5, Me.eventcolumn6, Me.eventcolumn7, Me.eventcolumn8})
        Me.eventgrid.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.None
        Me.eventgrid.GridControl = Me.EventGridControl
        Me.eventgrid.Name = "eventgrid"
        Me.eventgrid.OptionsCustomization.AllowColumnMoving = False
        Me.eventgrid.OptionsCustomization.AllowFilter = False
        Me.eventgrid.OptionsCustomization.AllowGroup = False
        Me.eventgrid.OptionsFind.ShowFindButton = False
        Me.eventgrid.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.eventgrid.OptionsSelection.MultiSelect = True
        Me.eventgrid.OptionsView.ShowGroupPanel = False
        Me.eventgrid.OptionsView.ShowIndicator = False
        Me.eventgrid.RowHeight = 24
        '
        'eventcolumn1
        '
        Me.eventcolumn1.Caption = "eventcolumn1"
        Me.eventcolumn1.FieldName = "status"
        Me.eventcolumn1.MaxWidth = 24
        Me.eventcolumn1.MinWidth = 24
        Me.eventcolumn1.Name = "eventcolumn1"
        Me.eventcolumn1.Visible = True
        Me.eventcolumn1.VisibleIndex = 0
        Me.eventcolumn1.Width = 24
        '
        'eventcolumn2
        '
        Me.eventcolumn2.Caption = "eventcolumn2"
        Me.eventcolumn2.DisplayFormat.FormatString = "dd.MM HH:mm:ss"
        Me.eventcolumn2.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.eventcolumn2.FieldName = "starttime"
        Me.eventcolumn2.MaxWidth = 120
        Me.eventcolumn2.Name = "eventcolumn2"
        Me.eventcolumn2.Visible = True
        Me.eventcolumn2.VisibleIndex = 1
        Me.eventcolumn2.Width = 92
        '
        'eventcolumn3
        '
        Me.eventcolumn3.Caption = "eventcolumn3"
        Me.eventcolumn3.FieldName = "stoptime"
        Me.eventcolumn3.MaxWidth = 120
        Me.eventcolumn3.Name = "eventcolumn3"
        Me.eventcolumn3.Visible = True
        Me.eventcolumn3.VisibleIndex = 2
        Me.eventcolumn3.Width = 92
        '
        'eventcolumn4
        '
        Me.eventcolumn4.Caption = "eventcolumn4"
        Me.eventcolumn4.FieldName = "user"
        Me.eventcolumn4.MaxWidth = 250
        Me.eventcolumn4.Name = "eventcolumn4"
        Me.eventcolumn4.Visible = True
        Me.eventcolumn4.VisibleIndex = 3
        Me.eventcolumn4.Width = 200
        '
        'eventcolumn5
        '
        Me.eventcolumn5.Caption = "eventcolumn5"
        Me.eventcolumn5.FieldName = "device"
        Me.eventcolumn5.Name = "eventcolumn5"
        Me.eventcolumn5.Visible = True
        Me.eventcolumn5.VisibleIndex = 4
        Me.eventcolumn5.Width = 200
        '
        'eventcolumn6
        '
        Me.eventcolumn6.Caption = "eventcolumn6"
        Me.eventcolumn6.FieldName = "source"
        Me.eventcolumn6.Name = "eventcolumn6"
        Me.eventcolumn6.Visible = True
        Me.eventcolumn6.VisibleIndex = 5
        Me.eventcolumn6.Width = 120
        '
        'eventcolumn7
        '
        Me.eventcolumn7.Caption = "eventcolumn7"
        Me.eventcolumn7.FieldName = "data"
        Me.eventcolumn7.Name = "eventcolumn7"
        Me.eventcolumn7.Visible = True
        Me.eventcolumn7.VisibleIndex = 6
        Me.eventcolumn7.Width = 120
        '
        'eventcolumn8
        '
        Me.eventcolumn8.Caption = "eventcolumn8"
        Me.eventcolumn8.FieldName = "message"
        Me.eventcolumn8.Name = "eventcolumn8"
        Me.eventcolumn8.Visible = True
        Me.eventcolumn8.VisibleIndex = 7
        Me.eventcolumn8.Width = 144
        '
        'MainEventGrid
        '
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(51, Byte), Integer), CType(CType(51, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.Controls.Add(Me.EventGridControl)
        Me.Name = "MainEventGrid"
        Me.Size = New System.Drawing.Size(992, 260)
        CType(Me.EventGridControl, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.eventgrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents EventGridControl As DevExpress.XtraGrid.GridControl
    Friend WithEvents eventcolumn1 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents eventcolumn2 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents eventcolumn3 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents eventcolumn5 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents eventcolumn6 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents eventcolumn7 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents eventcolumn8 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents eventgrid As atsskin.SkinGridView
    Friend WithEvents eventcolumn4 As DevExpress.XtraGrid.Columns.GridColumn
End Class
