Imports System.Windows.Controls

''' <summary>
''' Interaction logic for UCSurface.xaml
''' </summary>
Partial Public Class UCSurface

    ''' <summary>
    ''' SurfaceDialog reads comboSymbol by index, so item order matters.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub
End Class
