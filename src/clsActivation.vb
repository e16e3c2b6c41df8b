Class clsActivation
    Friend Function GetMainModuleCode() As String
        'which modules does this computer have?
        Dim MOD_Computer As String = "A"
        If cAdmin.DevMode Then MOD_Computer = "ABCX" 'all modules for testing only
        'future modules: B = comb, C = mix, D = opti, 
        '           X - Full version
        Return MOD_Computer
    End Function
    Friend Function ValidateModuleCode(ByVal ModuleCode As String) As Boolean
        'return true if the main/option modules contain any of the ModuleCode modules
        Dim blnValid As Boolean = False
        Dim str As String = GetMainModuleCode()
        Dim OneMod As String
        Dim i As Integer

        For i = 0 To Len(ModuleCode) - 1
            OneMod = ModuleCode.Substring(i, 1)
            blnValid = str.Contains(OneMod)

            If blnValid Then Exit For 'found - stop looking


        Next

        Return blnValid
    End Function
End Class
