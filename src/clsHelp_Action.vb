' Opens the help file's contents or index through Windows Forms Help, with frmMain as owner, and
' opens web addresses or manual files through Process.Start. Show_User_Manual maps an action key
' to a path in MyApp and shows a message if the launch fails.
Option Strict Off
Option Explicit On

Imports System

Imports Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Constants

Public Class clsHelp_Action

#Region "Private Variable Declaration"
    Private Update_Proceed As Boolean     'True=proceed with updating  false=exit sub
    Private Update_Process As Process
#End Region

#Region "Private Function Define"
#End Region

    Sub New()
        Update_Proceed = False
    End Sub

#Region "Private Sub Define"


#End Region

    Friend Sub Show_Help_Content()
        Help.ShowHelp(frmMain, MyApp.Help_Path, HelpNavigator.TableOfContents)
    End Sub
    Friend Sub Show_Help_Index()
        Help.ShowHelp(frmMain, MyApp.Help_Path, HelpNavigator.Index)
    End Sub
    Friend Sub Show_Website(ByVal Web_Address As String)
        Process.Start(Web_Address)
    End Sub
    Friend Sub Show_User_Manual(ByVal Action As String)
        Dim File_Name As String
        File_Name = ""
        ' An unmatched key leaves File_Name empty, which Process.Start rejects, so the catch shows
        ' the message.
        Select Case Action
            Case "Activation_Procedure"
                File_Name = MyApp.Activation_Procedure_Path
            Case "User_Manual"
                File_Name = MyApp.User_Manual_Path
            Case "Examples_Manual"
                File_Name = MyApp.Examples_Manual_Path
            Case "Redbook_Manual"
                File_Name = MyApp.Redbook_Manual_Path
        End Select

        Try
            Process.Start(File_Name)
        Catch e As Exception
            Dim msg As String
            msg = ""
            msg = msg & "Sorry.  Can't access " & File_Name & ". "
            msg = msg & "Please consult your system administrator for details."
            MsgBox(msg, MsgBoxStyle.Information, MyApp.Title)
            Exit Sub
        End Try
    End Sub

#Region "Event Procedures"
#End Region

End Class
