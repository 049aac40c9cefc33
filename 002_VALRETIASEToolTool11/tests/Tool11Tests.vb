''' <summary>
''' Checks three round trips. Choices saved on a sheet come back through a new LocalWPFOptions.
''' BehaviorHandler runs its two states once each and then ends. ToolBase gives back a form's
''' position only when the form is treated as floating. Each test builds its own objects.
''' </summary>
Public Class Tool11Tests
    <Fact>
    Public Sub SaveDataToSheet_KeepsTheChoicesThatTheNextDialogReadsBack()
        Dim nls As New NLS("VALRETIASEToolTool11", "EN", AppDomain.CurrentDomain.BaseDirectory)
        Dim sheet As New Sheet()
        Dim first As New LocalWPFOptions(New Tool11GlobalOptions(), nls, sheet)
        ' Index 1 holds the second symbol name, and its text comes from the NLS file in the test's
        ' base directory.
        Assert.Equal("Material removal required", first.SymbolItems(1))
        first.SymbolIndex = 2
        first.ProductionMethod = "milled"
        first.SurfaceRoughness = "Ra 1.6"

        first.SaveDataToSheet(sheet)
        Dim again As New LocalWPFOptions(New Tool11GlobalOptions(), nls, sheet)

        Assert.Equal(2, again.SymbolIndex)
        Assert.Equal("milled", again.ProductionMethod)
        Assert.Equal("Ra 1.6", again.SurfaceRoughness)
        ' A new sheet has no attributes, so nothing is read and ProductionMethod stays Nothing.
        Assert.Null(New LocalWPFOptions(New Tool11GlobalOptions(), nls, New Sheet()).ProductionMethod)
    End Sub

    <Fact>
    Public Sub SwitchState_RunsTheStatesInOrderAndEndsTheCommandAfterTheLast()
        Dim ran As New List(Of String)
        Dim handler As New BehaviorHandler(Sub(value) ran.Add("dialog"), Sub(value) ran.Add("read"))

        ' Before Start, CurrentState is -1, so Next leaves state at -1 and no state runs.
        handler.SwitchState(BehaviorHandler.SwitchTransition.Next, 0)
        Assert.Empty(ran)
        handler.SwitchState(BehaviorHandler.SwitchTransition.Start, 0)
        Assert.Equal(0, handler.CurrentState)
        ' Next moves from 0 to 1, the last of two states, so CurrentState returns to -1 before
        ' "read" runs; the later Next therefore runs nothing.
        handler.SwitchState(BehaviorHandler.SwitchTransition.Next, 0)
        Assert.Equal(-1, handler.CurrentState)
        handler.SwitchState(BehaviorHandler.SwitchTransition.Next, 0)

        Assert.Equal({"dialog", "read"}, ran)
    End Sub

    <Fact>
    Public Sub GetCurrentLocation_GivesBackWhereAFloatingFormWasPut()
        Using form As New Form()
            Dim left As Integer = 1
            Dim top As Integer = 2
            ToolBase.SetFormMode(form, Nothing, False, True, 120, 80)
            ' With floating False, left and top keep 1 and 2 even though the form sits at 120, 80.
            ToolBase.GetCurrentLocation(form, False, left, top)
            Assert.Equal({1, 2}, {left, top})

            ToolBase.GetCurrentLocation(form, True, left, top)

            Assert.Equal({120, 80}, {left, top})
        End Using
    End Sub
End Class
