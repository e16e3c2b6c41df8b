<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Starts the program once for all tests, in fresh local folders, by showing its main form.
''' </summary>
Friend Module Program_Start
    Private Started As Boolean = False
    Private Program_Culture As Globalization.CultureInfo
    ''' <summary>The dialogs the start showed, each as "caption: message".</summary>
    Friend Start_Dialogs As List(Of String)
    ''' <summary>The texts of the data tree's rows and of the status bar right after the start.</summary>
    Friend Start_Tree, Start_Status As List(Of String)

    Friend Sub Start_Program()
        ' Tests may run on other threads than the start: each gets the culture the start set up.
        If Started Then
            Threading.Thread.CurrentThread.CurrentCulture = Program_Culture
            Return
        End If
        Started = True
        If Directory.Exists("/tmp/UniPile5.Tests") Then Directory.Delete("/tmp/UniPile5.Tests", True)
        ' The main form's Load and Shown run aMain's two stages.
        Start_Dialogs = Answer_Dialogs(Sub()
                                           Main_Form.Show()
                                           Application.DoEvents()
                                       End Sub)
        Program_Culture = Threading.Thread.CurrentThread.CurrentCulture
        Dim Tree = My.Forms.frmTreeGrid.grid
        Start_Tree = Enumerable.Range(0, Tree.Rows.Count).Select(Function(r) CStr(Tree(r, "Text"))).ToList
        Start_Status = Main_Form.Controls.OfType(Of StatusStrip).SelectMany(Function(s) s.Items.Cast(Of ToolStripItem)).Select(Function(i) i.Text).ToList
    End Sub

    Friend ReadOnly Property Main_Form As Form
        Get
            Return My.Forms.frmMain
        End Get
    End Property

    ''' <summary>The rows of the data tree that show the form frmName.</summary>
    Friend Function Tree_Rows(ByVal frmName As String) As List(Of Integer)
        Dim Tree = My.Forms.frmTreeGrid.grid
        Return Enumerable.Range(0, Tree.Rows.Count).Where(Function(r) CStr(Tree(r, "frmName")) = frmName).ToList
    End Function

    ''' <summary>Clicks a row of the data tree, as the user selects a node.</summary>
    Friend Sub Click_Tree_Row(ByVal r As Integer)
        My.Forms.frmTreeGrid.grid.Select(r, 9, r, 9)
    End Sub
End Module
