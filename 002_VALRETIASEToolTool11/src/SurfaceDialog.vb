' Shows a dialog for choosing a surface texture symbol and saves the chosen settings into the
' active draft sheet. On load it localizes the captions, restores the saved form position and
' binds the hosted surface control to options built from the active sheet. OK rebuilds the symbol
' from the combo boxes and writes the options to the sheet. OK and Cancel both hide the form and
' move the current command's behavior handler to its next state. Hiding or closing the form stores
' its position back into the private configuration.
Imports System.Windows.Forms

Friend Class SurfaceDialog
    ''' <summary>
    ''' Starts as a default symbol so Symbol never returns Nothing, even before OK has been pressed.
    ''' </summary>
    Private _symbol As SurfFinishSymb = New SurfFinishSymb()

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Callers read the result here after OK. The return value of GetStartSymbol is not used.
    ''' </summary>
    Friend ReadOnly Property Symbol As SurfFinishSymb
        Get
            Return _symbol
        End Get
    End Property


    Private Sub Form_Load(sender As Object, e As EventArgs) Handles Me.Load
        Dim status As Integer

        'Set the form caption
        Me.Text = VALRETIATool.ToolNls.GetNLString("Cmd3.CmdText", status)
        ' A positive status means the lookup failed, so a fixed English caption is used instead.
        If status > 0 Then Me.Text = "Surface Texture Summary"

        'You can also expose each control caption so a user can "localize" them by editing an xml file.
        Dim header As String = VALRETIATool.ToolNls.GetNLString("SurfaceDialog.DlgHeader", status)
        ' The header key overrides the command caption only when its own lookup succeeds. The
        ' button captions below are set whatever their status.
        If status = 0 Then Me.Text = header
        Me.BtnOK.Text = VALRETIATool.ToolNls.GetNLString("SurfaceDialog.BtnOK", status)
        Me.BtnCancel.Text = VALRETIATool.ToolNls.GetNLString("SurfaceDialog.BtnCancel", status)

        With VALRETIATool.ToolOptions
            ' Places the form using the left and top positions that were last saved in the private
            ' configuration.
            ToolBase.SetFormMode(Me, VALRETIATool.SEApplication, False, VALRETIATool.MyCommands.CurrentCommand.CmdDefinition.DialogFloating, .PrivateConfig.Form1Left, .PrivateConfig.Form1Top)
        End With

        Dim myDraftSheet As SolidEdgeDraft_VALRETIA.Sheet = Nothing
        'If the default document is a draft document...
        If VALRETIATool.SEApplication.ActiveDocumentType = SolidEdgeFramework_VALRETIA.DocumentTypeConstants.igDraftDocument Then
            'Get the active sheet.
            myDraftSheet = (CType(VALRETIATool.SEApplication.ActiveDocument, SolidEdgeDraft_VALRETIA.DraftDocument)).ActiveSheet

            'Define the local options AFTER we have anough information to find the scale of the SE environment
            Dim localOptions As New LocalWPFOptions(VALRETIATool.ToolOptions.GlobalConfig, VALRETIATool.ToolNls, myDraftSheet)
            ' The DataContext is set only for draft documents. With any other document type the
            ' control keeps whatever context it had.
            Me.UcSurface1.DataContext = localOptions
        End If

        ToolBase.ReleaseCOM(myDraftSheet)
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles BtnOK.Click

        Dim myDraftSheet As SolidEdgeDraft_VALRETIA.Sheet = Nothing
        ' The result is set before saving, so it is OK even if the save below fails.
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Dim localOptions As LocalWPFOptions = DirectCast(Me.UcSurface1.DataContext, LocalWPFOptions)
        ' Rebuilds _symbol from the current control values before the sheet is touched.
        GetStartSymbol()

        Try
            ' If the cast, the sheet lookup or SaveDataToSheet throws, the exception is caught.
            ' The sheet reference is still released and the command still advances.
            myDraftSheet = (CType(VALRETIATool.SEApplication.ActiveDocument, SolidEdgeDraft_VALRETIA.DraftDocument)).ActiveSheet
            localOptions.SaveDataToSheet(myDraftSheet)
        Catch ex As Exception

        Finally
            ToolBase.ReleaseCOM(myDraftSheet)
        End Try

        Me.Hide()
        ' Cancel makes the same transition, so the two paths differ only in DialogResult and in
        ' the save.
        VALRETIATool.MyCommands.CurrentCommand.BehaviorHnd.SwitchState(BehaviorHandler.SwitchTransition.Next, 0)
    End Sub

    Private Sub BtnAbort_Click(sender As Object, e As EventArgs) Handles BtnCancel.Click
        ' Cancel reports Abort rather than Cancel and leaves _symbol as it was.
        Me.DialogResult = Windows.Forms.DialogResult.Abort
        Me.Hide()
        VALRETIATool.MyCommands.CurrentCommand.BehaviorHnd.SwitchState(BehaviorHandler.SwitchTransition.Next, 0)
    End Sub

    Private Sub SurfaceDialog_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        With VALRETIATool.ToolOptions
            ' Same position capture as when the form is hidden, so the location is kept however
            ' the form goes away.
            ToolBase.GetCurrentLocation(Me, VALRETIATool.MyCommands.CurrentCommand.CmdDefinition.DialogFloating, .PrivateConfig.Form1Left, .PrivateConfig.Form1Top)
        End With
    End Sub

    Private Sub SurfaceDialog_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
        If Me.Visible Then
            If VALRETIATool.MyCommands.CurrentCommand.CmdDefinition.DoMouseEvents Then
            End If
            Exit Sub
        End If

        ' If the Dialog was visible then save the current form location
        With VALRETIATool.ToolOptions
            ' Only the hide path gets here, and it records where the user left the form for the
            ' next SetFormMode call.
            ToolBase.GetCurrentLocation(Me, VALRETIATool.MyCommands.CurrentCommand.CmdDefinition.DialogFloating, .PrivateConfig.Form1Left, .PrivateConfig.Form1Top)
        End With
    End Sub

    Private Function GetStartSymbol() As Object
        ' A new instance each time, so values from an earlier OK never carry over.
        _symbol = New SurfFinishSymb()


        If (Not Me.UcSurface1.comboSurfaceRoughness.SelectedItem Is Nothing) Then
            ' SelectedItem is an Object, so Replace is called late-bound. Each "/" becomes a
            ' carriage return, so "A/B" is stored as two lines.
            _symbol.SamplingLength = Me.UcSurface1.comboSurfaceRoughness.SelectedItem.Replace("/", vbCr)
        End If
        ' Falls back to the typed text when nothing is selected from the list.
        If (String.IsNullOrEmpty(_symbol.SamplingLength) And String.IsNullOrEmpty(Me.UcSurface1.comboSurfaceRoughness.Text) = False) Then
            _symbol.SamplingLength = Me.UcSurface1.comboSurfaceRoughness.Text.Replace("/", vbCr)
        End If
        'surface texture symbol types:
        '        igDimSurfTextureSymBasicNoMaterialRemoval
        '        igDimSurfTextureSymBasicMaterialRemoval
        '        igDimSurfTextureSymBasicMaterialRemovalOptional
        '        igDimSurfTextureSymBasicExpandedNoMaterialRemoval
        '        igDimSurfTextureSymBasicExpandedMaterialRemoval
        '        igDimSurfTextureSymBasicExpandedMaterialRemovalOptional
        If (Not Me.UcSurface1.comboProductionMethod.SelectedItem Is Nothing) Then
            _symbol.ProductionMethod = Me.UcSurface1.comboProductionMethod.SelectedItem.Replace("/", vbCr)
        End If
        If (String.IsNullOrEmpty(_symbol.ProductionMethod) And String.IsNullOrEmpty(Me.UcSurface1.comboProductionMethod.Text) = False) Then
            _symbol.ProductionMethod = Me.UcSurface1.comboProductionMethod.Text.Replace("/", vbCr)
        End If

        ' Any text in either field selects the Expanded variant, which can show it. For example,
        ' index 1 with a production method gives ExpandedMaterialRemoval.
        Dim hasTextExpression As Boolean = Not String.IsNullOrEmpty(_symbol.SamplingLength) Or Not String.IsNullOrEmpty(_symbol.ProductionMethod)

        Select Case UcSurface1.comboSymbol.SelectedIndex
            Case 0
                If hasTextExpression Then
                    _symbol.SurfaceFinishSymbol = SolidEdgeConstants_VALRETIA.DimSurfTextureSymTypeConstants.igDimSurfTextureSymBasicExpandedNoMaterialRemoval
                Else
                    _symbol.SurfaceFinishSymbol = SolidEdgeConstants_VALRETIA.DimSurfTextureSymTypeConstants.igDimSurfTextureSymBasicNoMaterialRemoval
                End If
            Case 1
                If hasTextExpression Then
                    _symbol.SurfaceFinishSymbol = SolidEdgeConstants_VALRETIA.DimSurfTextureSymTypeConstants.igDimSurfTextureSymBasicExpandedMaterialRemoval
                Else
                    _symbol.SurfaceFinishSymbol = SolidEdgeConstants_VALRETIA.DimSurfTextureSymTypeConstants.igDimSurfTextureSymBasicMaterialRemoval
                End If
            Case 2
                If hasTextExpression Then
                    _symbol.SurfaceFinishSymbol = SolidEdgeConstants_VALRETIA.DimSurfTextureSymTypeConstants.igDimSurfTextureSymBasicExpandedMaterialRemovalOptional
                Else
                    _symbol.SurfaceFinishSymbol = SolidEdgeConstants_VALRETIA.DimSurfTextureSymTypeConstants.igDimSurfTextureSymBasicMaterialRemovalOptional
                End If
            ' With no selection, index -1, the symbol type keeps the default from the new
            ' SurfFinishSymb.
            Case Else
                'Do nothing
        End Select

        Return _symbol
    End Function
End Class
