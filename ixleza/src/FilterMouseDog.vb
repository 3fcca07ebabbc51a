''' <summary>
''' Mouse idle detector, generates event when there is no mouse move/click
''' </summary>
''' <remarks></remarks>
Public Class FilterMouseDog
    Implements IMessageFilter

#Region " Local types "

    Public Delegate Sub MouseIdleEventHandler(ByVal idle As Boolean)

#End Region

#Region " Local data "

    Public Event MouseIdle As MouseIdleEventHandler

    ''' <summary>
    ''' Timer tick value, when exceeding this value, the set idle status
    ''' is generated
    ''' </summary>
    ''' <remarks></remarks>
    Private Const IDLETICKCOUNT As Integer = 3


    ''' <summary>
    ''' The timer object of the ide detector
    ''' </summary>
    ''' <remarks></remarks>
    Private WithEvents mousetimer As Timer


    Private idleticks As Integer
    Private idlestate As Boolean
    Private lastpoint As Point


#End Region

#Region " Constructor/destructor "

    Public Sub New()
        ' Ticks every 2 seconds; with IDLETICKCOUNT 3, idle is reported 4 to 6 seconds after the
        ' last activity, depending on where in the interval it fell.
        mousetimer = New Timer With {.Interval = 2000, .Enabled = True}
    End Sub

#End Region


    Public ReadOnly Property Idle As Boolean
        Get
            Return idlestate
        End Get
    End Property

    ''' <summary>
    ''' Process of filters
    ''' </summary>
    ''' <param name="m"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function PreFilterMessage(ByRef m As Message) As Boolean Implements IMessageFilter.PreFilterMessage
        Dim aktiv As Boolean

        Select Case m.Msg
            Case &H200 ' WM_MOUSEMOVE
                Dim newmouseposition As Point = Cursor.Position
                ' Only a changed cursor position counts, so move messages without real movement do
                ' not reset idle.
                If newmouseposition.X <> lastpoint.X OrElse newmouseposition.Y <> lastpoint.Y Then
                    lastpoint = newmouseposition
                    aktiv = True
                End If

            Case &H201, &H204, &H20A ' WM_LBUTTONDOWN, WM_RBUTTONDOWN, WM_MOUSEWHEEL
                aktiv = True

            Case &H202 ' WM_LBUTTONUP
            ' Button releases and double clicks are not treated as activity.
            Case &H203 ' WM_LBUTTONDBLCLK

        End Select

        If aktiv Then
            idleticks = 0
            If idlestate Then
                idlestate = False
                ' Raised only on the change from idle to active, not on every move.
                RaiseEvent MouseIdle(False)
            End If
        End If
        ' False lets every message continue to its control.
        Return False
    End Function

    ''' <summary>
    ''' Stops this processor
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Dispose()
        mousetimer.Enabled = False
        mousetimer.Dispose()
    End Sub


    ''' <summary>
    ''' The timer object that counts idle state
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub mousetimer_Tick(sender As Object, e As System.EventArgs) Handles mousetimer.Tick
        ' Counting stops at IDLETICKCOUNT, so MouseIdle(True) is raised once per idle period until
        ' activity resets the count.
        If idleticks <> IDLETICKCOUNT Then
            idleticks += 1
            If idleticks = IDLETICKCOUNT Then
                idlestate = True
                RaiseEvent MouseIdle(True)
            End If
        End If
    End Sub
End Class
