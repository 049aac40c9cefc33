''' <summary>
''' Takes a command through its states: Start enters the first, Next the following one, and the
''' command ends once the last state has run. Each state gets the value of the transition.
''' </summary>
Public Class BehaviorHandler
    Public Enum SwitchTransition
        Start
        [Next]
    End Enum

    Private ReadOnly _states As Action(Of Integer)()

    Public Sub New(ParamArray states As Action(Of Integer)())
        _states = states
    End Sub

    ''' <summary>
    ''' -1 while the command is not running.
    ''' </summary>
    Public ReadOnly Property CurrentState As Integer = -1

    Public Sub SwitchState(transition As SwitchTransition, value As Integer)
        Dim state As Integer = -1
        Select Case transition
            Case SwitchTransition.Start
                state = 0
            Case SwitchTransition.Next
                If _CurrentState >= 0 Then state = _CurrentState + 1
        End Select
        If state < 0 OrElse state >= _states.Length Then
            _CurrentState = -1
            Exit Sub
        End If

        _CurrentState = If(state = _states.Length - 1, -1, state)
        _states(state)(value)
    End Sub
End Class
