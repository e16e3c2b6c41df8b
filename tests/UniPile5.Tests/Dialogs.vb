Imports System.Reflection

''' <summary>
''' Answers the modal dialogs an action shows, as a user would: each one's caption and message are
''' recorded, then the first button whose text holds the next answer (or the first button) is clicked.
''' </summary>
Friend Module Dialogs

    Friend Function Answer_Dialogs(ByVal Action As Action, ParamArray Answers() As String) As List(Of String)
        Dim Seen As New List(Of String)
        Dim Answered As New HashSet(Of Form)
        Dim Ticker As New Timer With {.Interval = 100}
        AddHandler Ticker.Tick,
            Sub()
                ' The newest dialog not yet answered: one opened from another's button comes after it.
                Answered.RemoveWhere(Function(f) Not f.Visible)
                Dim Dialog As Form = Application.OpenForms.Cast(Of Form).LastOrDefault(Function(f) f.Modal AndAlso f.Visible AndAlso Not Answered.Contains(f))
                If Dialog Is Nothing Then Return
                Answered.Add(Dialog)
                Seen.Add(Dialog.Text & ": " & Message_Of(Dialog))
                Dim Wanted As String = If(Seen.Count <= Answers.Length, Answers(Seen.Count - 1), "")
                Dim Buttons = All_Controls(Dialog).OfType(Of Button).ToList
                ' A path answers a file dialog: it goes into the file name box.
                If Wanted.StartsWith("/") Then
                    All_Controls(Dialog).OfType(Of ComboBox).First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = Wanted
                    Wanted = If(TypeOf Dialog.Tag Is SaveFileDialog OrElse Dialog.Text.StartsWith("Save") OrElse Dialog.Text.StartsWith("Export"), "Save", "Open")
                End If
                Dim Choice = Buttons.FirstOrDefault(Function(b) Wanted <> "" AndAlso b.Text.Replace("&", "") = Wanted)
                If Choice Is Nothing Then Choice = Buttons.FirstOrDefault(Function(b) Wanted <> "" AndAlso b.Text.Replace("&", "").Contains(Wanted))
                If Choice Is Nothing Then Choice = Buttons.FirstOrDefault(Function(b) b.DialogResult = DialogResult.OK OrElse b.DialogResult = DialogResult.Yes)
                ' The click runs after this tick, so a dialog it opens is answered by a later tick; a
                ' dialog still open after its click takes the next answer.
                Dialog.BeginInvoke(New MethodInvoker(Sub()
                                                         If Choice IsNot Nothing Then Choice.PerformClick() Else Dialog.Close()
                                                         Answered.Remove(Dialog)
                                                     End Sub))
            End Sub
        Ticker.Start()
        Try
            Action()
        Finally
            Ticker.Stop()
            Ticker.Dispose()
        End Try
        Return Seen
    End Function

    Private Function All_Controls(ByVal Parent As Control) As IEnumerable(Of Control)
        Return Parent.Controls.Cast(Of Control).SelectMany(Function(c) {c}.Concat(All_Controls(c)))
    End Function

    ''' <summary>Labels', text boxes' and check boxes' texts, or for Mono's message box its message field.</summary>
    Private Function Message_Of(ByVal Dialog As Form) As String
        Dim Texts = All_Controls(Dialog).Where(Function(c) TypeOf c Is Label OrElse TypeOf c Is TextBoxBase OrElse TypeOf c Is CheckBox).Select(Function(c) c.Text).ToList
        For Each Field In Dialog.GetType.GetFields(BindingFlags.Instance Or BindingFlags.NonPublic)
            If Field.FieldType Is GetType(String) Then Texts.Add(CStr(Field.GetValue(Dialog)))
        Next
        Return String.Join(" ", Texts)
    End Function

End Module
