<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Starts the program once for all tests the way frmMain's Load does, in fresh local folders.
''' </summary>
Friend Module Program_Start
    Private Started As Boolean = False

    Friend Sub Start_Program()
        If Started Then Return
        Started = True
        If Directory.Exists("/tmp/UniPile5.Tests") Then Directory.Delete("/tmp/UniPile5.Tests", True)
        Dim Main_Application As New aMain
        Main_Application.Initialize_Main_Application()
    End Sub

    Friend ReadOnly Property Main_Form As Form
        Get
            Return My.Forms.frmMain
        End Get
    End Property
End Module
