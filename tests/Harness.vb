Imports System.Windows.Forms
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' Each test gets a stand-in terminal on a new pseudo-terminal and a ControlBCP8000 pointed at it.
Public MustInherit Class TerminalTest
    Implements IDisposable

    Protected ReadOnly Terminal As New TerminalStandIn()
    Protected ReadOnly Control As New ControlBCP8000() With {.PortName = Terminal.PortName}
    Protected CommunicationErrors As Integer

    Protected Sub New()
        AddHandler Control.CommunicationError, Sub() CommunicationErrors += 1
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Terminal.Dispose()
    End Sub

    ' The stand-in handled exactly these commands, in this order.
    Protected Sub AssertCommands(ByVal ParamArray letters As Char())
        Assert.True(Terminal.WaitLines(letters.Length))
        Threading.Thread.Sleep(300)
        Assert.Equal(letters, Terminal.Lines.Select(Function(l) l(0)).ToArray())
    End Sub
End Class

' Answers the modal forms that a call shows: at each tick the next step gets the topmost modal form.
Public Class Dialogs
    Implements IDisposable

    Private ReadOnly mSteps As Queue(Of Action(Of Form))
    Private ReadOnly mTimer As New Timer With {.Interval = 150}
    ' The text of each form a step was given (a message box's message, else the caption).
    Public ReadOnly Messages As New List(Of String)

    Public Sub New(ByVal ParamArray steps As Action(Of Form)())
        mSteps = New Queue(Of Action(Of Form))(steps)
        AddHandler mTimer.Tick, AddressOf Tick
        mTimer.Start()
    End Sub

    Public ReadOnly Property Done As Boolean
        Get
            Return mSteps.Count = 0
        End Get
    End Property

    Private Sub Tick(ByVal sender As Object, ByVal e As EventArgs)
        Dim top As Form = Application.OpenForms.Cast(Of Form).LastOrDefault(Function(f) f.Modal AndAlso f.Visible)
        If top Is Nothing OrElse mSteps.Count = 0 Then Return
        Dim stepAction As Action(Of Form) = mSteps.Dequeue()
        Dim text As Reflection.FieldInfo = top.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        Messages.Add(If(text Is Nothing, top.Text, CStr(text.GetValue(top))))
        top.BeginInvoke(Sub() stepAction(top))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        mTimer.Dispose()
    End Sub

    Public Shared Function Find(Of T As Control)(ByVal f As Form, ByVal name As String) As T
        Return CType(f.Controls.Find(name, True)(0), T)
    End Function

    Private Shared Function All(ByVal c As Control) As IEnumerable(Of Control)
        Return c.Controls.Cast(Of Control).SelectMany(Function(x) All(x).Concat({x}))
    End Function

    Public Shared Sub Click(ByVal f As Form, ByVal text As String)
        All(f).OfType(Of Button).First(Function(b) b.Text = text).PerformClick()
    End Sub

    ' Types into an input box and presses OK.
    Public Shared Sub Type(ByVal f As Form, ByVal text As String)
        All(f).OfType(Of TextBox).First().Text = text
        Click(f, "OK")
    End Sub
End Class
