' Stand-in for the Atalasoft image viewer control (commercial, not available here), used only by
' frmTemp's designer: a plain control holding the members the designer sets.
Namespace Global.Atalasoft.Imaging.WinControls

    Public Class ImageViewer
        Inherits System.Windows.Forms.Control

        Public Property DisplayProfile As Object
        Public Property OutputProfile As Object
        Public Property Selection As Object
        Public ReadOnly Property Magnifier As New Magnifier

    End Class

    Public Class Magnifier
        Public Property BackColor As System.Drawing.Color
        Public Property BorderColor As System.Drawing.Color
        Public Property Size As System.Drawing.Size
    End Class

End Namespace
