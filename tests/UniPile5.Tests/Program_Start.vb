<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Starts the program once for all tests the way frmMain's Load does, in fresh local folders.
''' </summary>
Friend Module Program_Start
    Private Started As Boolean = False

    Friend Sub Start_Program()
        ' Tests may run on other threads than the start: each gets the writable culture the start sets up.
        If Started Then
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo(User_Culture)
            Return
        End If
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
