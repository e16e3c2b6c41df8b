<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Starts the program once for all tests, in fresh local folders, by showing its main form.
''' </summary>
Friend Module Program_Start
    Private Started As Boolean = False
    ''' <summary>The dialogs the start showed, each as "caption: message".</summary>
    Friend Start_Dialogs As List(Of String)

    Friend Sub Start_Program()
        ' Tests may run on other threads than the start: each gets the writable culture the start sets up.
        If Started Then
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo(User_Culture)
            Return
        End If
        Started = True
        If Directory.Exists("/tmp/UniPile5.Tests") Then Directory.Delete("/tmp/UniPile5.Tests", True)
        ' The main form's Load and Shown run aMain's two stages.
        Start_Dialogs = Answer_Dialogs(Sub()
                                           Main_Form.Show()
                                           Application.DoEvents()
                                       End Sub)
    End Sub

    Friend ReadOnly Property Main_Form As Form
        Get
            Return My.Forms.frmMain
        End Get
    End Property
End Module
