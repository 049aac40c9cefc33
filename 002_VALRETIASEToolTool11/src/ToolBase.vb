''' <summary>
''' Placing the tool's forms and releasing Solid Edge objects.
''' </summary>
Public Class ToolBase
    ''' <summary>
    ''' A floating form goes to the stored left and top; any other form is centred on the screen.
    ''' </summary>
    Public Shared Sub SetFormMode(form As Form, seApplication As SolidEdgeFramework_VALRETIA.Application, topMost As Boolean, floating As Boolean, left As Integer, top As Integer)
        form.TopMost = topMost
        If floating Then
            form.StartPosition = FormStartPosition.Manual
            form.Location = New System.Drawing.Point(left, top)
        Else
            form.StartPosition = FormStartPosition.CenterScreen
        End If
    End Sub

    ''' <summary>
    ''' Only a floating form writes its location back.
    ''' </summary>
    Public Shared Sub GetCurrentLocation(form As Form, floating As Boolean, ByRef left As Integer, ByRef top As Integer)
        If floating Then
            left = form.Left
            top = form.Top
        End If
    End Sub

    Public Shared Sub ReleaseCOM(comObject As Object)
        ToolBaseFunctions.ReleaseCOM(comObject)
    End Sub
End Class
