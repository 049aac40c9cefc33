''' <summary>
''' UCSurface's DataContext: the items of its three combo boxes and the current choices, which a
''' sheet keeps in its attribute set.
''' </summary>
Public Class LocalWPFOptions
    ''' <summary>
    ''' The attribute set that both the constructor and SaveDataToSheet use, so choices saved on a
    ''' sheet are found again when the next dialog opens.
    ''' </summary>
    Private Const SheetAttributeSet As String = "VALRETIASurfaceTexture"

    ''' <summary>
    ''' The symbol names are in the order that SurfaceDialog reads comboSymbol's index.
    ''' </summary>
    Public Sub New(globalConfig As Tool11GlobalOptions, toolNls As NLS, sheet As Sheet)
        Dim status As Integer
        SymbolItems = New List(Of String) From {
            toolNls.GetNLString("SurfaceDialog.SymbolNoMaterialRemoval", status),
            toolNls.GetNLString("SurfaceDialog.SymbolMaterialRemoval", status),
            toolNls.GetNLString("SurfaceDialog.SymbolMaterialRemovalOptional", status)}
        ' These are the global option lists themselves, not copies, so a change made through
        ' either reference shows in both.
        ProductionMethodItems = globalConfig.ProductionMethods
        SurfaceRoughnessItems = globalConfig.SurfaceRoughnessValues

        Dim atts As New SEAttributes With {.AttributeListName = SheetAttributeSet}
        ' If the sheet has no attributes in this set, the defaults stay: SymbolIndex 0, and
        ' ProductionMethod and SurfaceRoughness Nothing.
        If atts.GetAttributesCount(sheet) > 0 Then
            ' The value comes back as the text written by SaveDataToSheet's CStr, so an index of 2
            ' is stored as "2" and read back as 2.
            SymbolIndex = CInt(atts.GetAttributeByName(sheet, "SymbolIndex"))
            ProductionMethod = atts.GetAttributeByName(sheet, "ProductionMethod")
            SurfaceRoughness = atts.GetAttributeByName(sheet, "SurfaceRoughness")
        End If
    End Sub

    Public ReadOnly Property SymbolItems As List(Of String)
    Public ReadOnly Property ProductionMethodItems As List(Of String)
    Public ReadOnly Property SurfaceRoughnessItems As List(Of String)
    Public Property SymbolIndex As Integer
    Public Property ProductionMethod As String
    Public Property SurfaceRoughness As String

    Public Sub SaveDataToSheet(sheet As Sheet)
        Dim atts As New SEAttributes With {.AttributeListName = SheetAttributeSet}
        atts.SetAttributeByName(sheet, "SymbolIndex", CStr(SymbolIndex))
        atts.SetAttributeByName(sheet, "ProductionMethod", ProductionMethod)
        atts.SetAttributeByName(sheet, "SurfaceRoughness", SurfaceRoughness)
    End Sub
End Class
