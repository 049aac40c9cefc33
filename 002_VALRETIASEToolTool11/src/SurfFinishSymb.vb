''' <summary>
''' A surface texture symbol: its type and its two texts.
''' </summary>
Friend Class SurfFinishSymb
    Friend Property SamplingLength As String
    Friend Property ProductionMethod As String
    Friend Property SurfaceFinishSymbol As DimSurfTextureSymTypeConstants
End Class
