' Delays a control's tooltip until the pointer has rested on it for 500 ms. MouseEnter starts a
' timer, each tick passes a SetToolTip call with the current caption to the control's thread, and
' MouseLeave stops the timer and hides the tooltip.
Imports System.Timers
Imports System.Threading

Public Class ThrottledToolTipHandler
    Private WithEvents _tooltipTarget As Control
    Private ReadOnly _tooltipManager As ToolTip
    Private _caption As String
    Private WithEvents _timer As Timers.Timer

    Private ReadOnly _invokeHandler As InvokeHandler

    Public Sub New(ByVal tooltipTarget As Control, ByVal tooltipManager As ToolTip, ByVal caption As String)
        _tooltipTarget = tooltipTarget
        _tooltipManager = tooltipManager
        _caption = caption
        _timer = New Timers.Timer
        _timer.Enabled = False
        _timer.Interval = 500
        ' AutoReset keeps ticking every 500 ms while the pointer stays, so SetToolTip is applied
        ' again and a caption from OnCultureChanged shows on the next tick.
        _timer.AutoReset = True
        _invokeHandler = AddressOf SynchronizedInvoke
    End Sub

    Public Sub OnCultureChanged(ByVal newCaption As String)
        _caption = newCaption
    End Sub

    Private Sub TargetMouseEnter(ByVal sender As Object, ByVal e As EventArgs) Handles _tooltipTarget.MouseEnter
        _timer.Start()
    End Sub

    Private Sub TargetMouseLeave(ByVal sender As Object, ByVal e As EventArgs) Handles _tooltipTarget.MouseLeave
        _timer.Stop()
        _tooltipManager.Hide(_tooltipTarget)
    End Sub

    Private Sub TimerElapsed() Handles _timer.Elapsed
        ' No SynchronizingObject is set, so Elapsed runs on a pool thread and the UI call goes
        ' through Invoke.
        If _tooltipTarget.InvokeRequired Then
            _tooltipTarget.Invoke(_invokeHandler)
        End If
    End Sub

    Private Delegate Sub InvokeHandler()

    Private Sub SynchronizedInvoke()
        _tooltipManager.SetToolTip(_tooltipTarget, _caption)
    End Sub

End Class
