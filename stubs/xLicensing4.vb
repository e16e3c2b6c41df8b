' Stand-in for the licensing library xLicensing4 (a licence server's client, not available here).
' It always refuses: nothing is activated, registered or reset, and the mode stays DEMO, the
' program's own unlicensed mode. No key, setting, file or start option lifts DEMO.
Namespace Global.xLicensing4

    Public Module cMain

        Private Application_Info() As Object

        Public Sub Initialize(ByVal Validation() As Object)
            Application_Info = Validation
        End Sub

        ''' <summary>No licence is found on this machine: the answer is the unlicensed mode's empty URL.</summary>
        Public Function Machine_Activation() As String
            Return ""
        End Function

        ''' <summary>The licence server cannot be reached, so activation is refused and the mode stays DEMO.</summary>
        Public Function Manual_Activation() As String
            MsgBox("Activation is not available: the licence server cannot be reached.", MsgBoxStyle.Information, "Activation")
            Return Get_Licence_Info("Mode")
        End Function

        Public Sub Main_Registration()
            MsgBox("Registration is not available: the licence server cannot be reached.", MsgBoxStyle.Information, "Registration")
        End Sub

        Public Sub User_Reset_Licence()
            MsgBox("There is no licence on this machine to reset.", MsgBoxStyle.Information, "Reset Activation")
        End Sub

        Public Function Manage_Users() As Boolean
            MsgBox("User management is not available: the licence server cannot be reached.", MsgBoxStyle.Information, "Manage Users")
            Return False
        End Function

        Public Sub View_Activation_Log()
            MsgBox("No activation has been recorded on this machine.", MsgBoxStyle.Information, "Activation Log")
        End Sub

        Public Function Get_Licence_Info(ByVal Key As String) As String
            Select Case Key
                Case "Mode" : Return "DEMO"
                Case "Computer" : Return Environment.MachineName
                Case "User" : Return Environment.UserName
                Case Else : Return ""
            End Select
        End Function

        ''' <summary>The unlicensed DEMO session starts; DEMO's limits stay in force.</summary>
        Public Function Logon_User(ByVal Mode As Integer) As Boolean
            Return True
        End Function

        Public Sub Logoff_User()
        End Sub

        Public Function Show_Activation_Message(ByVal Flag As Boolean) As Boolean
            Return False
        End Function

        Public Function Get_DLL_Version() As String
            Return "...xLicensing4 stand-in v" & Global.UniPile5.My.Application.Info.Version.ToString
        End Function

    End Module

End Namespace
