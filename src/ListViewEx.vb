' A ListView that turns on double buffering to reduce repaint flicker.
#Region "Imports"
Imports System.Drawing
Imports System.Windows.Forms
#End Region

Public Class ListViewEx : Inherits ListView

    Public Sub New()
        ' DoubleBuffered is a protected Control property, so only a subclass can set it.
        Me.DoubleBuffered = True
    End Sub

End Class
