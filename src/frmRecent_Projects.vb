' Shows a dialog that lists recently opened project files, shows details of the selected one, and
' lets the user remove entries or open one. Load builds every control in code, fills the private
' Projects array from the user-defaults list, and copies each entry into a grid row whose "#"
' number is its array index. Moving the grid's current cell fires grid_AfterRowColChange, which
' enables the buttons and fills the labels from that array entry. The startup checkbox is read
' from a stored variable on load and written back on closing.
Imports C1.Win.C1FlexGrid

Public Class frmRecent_Projects

    ' Constants
    Private RegularFont As New Font("Microsoft Sans Serif", 8.25, FontStyle.Regular)
    Private BoldFont As New Font("Microsoft Sans Serif", 8.25, FontStyle.Bold)

    ' Set Structure
    Friend Structure StrProjects
        Dim Count As Integer
        Dim Path As String
        Dim ID As Integer
        Dim Filename As String
        Dim pName As String
        Dim pNumber As String
        Dim pDescription As String
        Dim pDate As String
        Dim pAddress As String
        Dim cName As String
        Dim cContact As String
        Dim cAddress As String
    End Structure
    ''' <summary>
    ''' Holds two empty records until Get_Recents_Projects resizes it with ReDim.
    ''' </summary>
    Private Projects(1) As StrProjects

    ' Design Objects
    Private Project_List_Header As New Label
    Private Project_Info_Header As New Label
    ''' <summary>
    ''' Only indexes 1 to 5 are created in Load, so index 0 stays Nothing.
    ''' </summary>
    Private Project_Info(5) As Label
    Private Client_Info_Header As New Label
    ''' <summary>
    ''' Only indexes 1 to 3 are created, so index 0 stays Nothing.
    ''' </summary>
    Private Client_Info(3) As Label
    Private Path_Info_Header As New Label
    Private Path_Info As New TextBox
    ''' <summary>
    ''' Indexes 0 to 3 are Remove Item, Remove All, Open and Exit, in the order of Button_Name;
    ''' grid_AfterRowColChange enables 0 to 2 by index.
    ''' </summary>
    Private Button(3) As Button
    Private CheckBox As New CheckBox
    ''' <summary>
    ''' WithEvents is required for the Handles clause on grid_AfterRowColChange.
    ''' </summary>
    Private WithEvents grid As New C1FlexGrid

#Region " Sub New Form "

    ' On Form Load
    Private Sub frmRecent_Projects_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Declare Variables
        Dim pos_top As Integer = 10
        Dim pos_fix As Integer = 30
        Dim grid_height As Integer = 250
        Dim pos_left As Integer = 15
        Dim pos_right As Integer = 375

        ' With the values above, the form is 375 + 300 = 675 wide and 250 + 185 = 435 high.
        Me.Width = pos_right + 300
        Me.Height = grid_height + 185

        ' Place the form on the center of the screen
        Dim pos_screen_left As Integer = (My.Computer.Screen.WorkingArea.Width - Me.Width) \ 2
        ' On a 1920-wide working area this gives (1920 - 675) \ 2 = 622; if the screen is narrower
        ' than the form, it falls back to 100.
        If pos_screen_left <= 0 Then pos_screen_left = 100
        Dim pos_screen_top As Integer = (My.Computer.Screen.WorkingArea.Height - Me.Height) \ 2
        If pos_screen_top <= 0 Then pos_screen_top = 100
        Me.Left = pos_screen_left
        Me.Top = pos_screen_top

        ' ======= Project List Info =======
        Project_List_Header.Top = pos_top
        Project_List_Header.Left = pos_left
        Project_List_Header.Font = BoldFont
        Project_List_Header.Text = "Project List:"
        Project_List_Header.AutoSize = True
        Me.Controls.Add(Project_List_Header)

        ' ======= Project Info =======

        Project_Info_Header.Top = pos_fix
        Project_Info_Header.Left = pos_right
        Project_Info_Header.Font = BoldFont
        Project_Info_Header.Text = "Project Information:"
        Project_Info_Header.AutoSize = True
        Me.Controls.Add(Project_Info_Header)

        For k = 1 To 5

            ' Set properties
            Project_Info(k) = New Label
            ' Rows are 20 pixels apart, giving tops of 50, 70, 90, 110 and 130 for k = 1 to 5.
            Project_Info(k).Top = pos_fix + (k * 20)
            Project_Info(k).Left = pos_right
            Project_Info(k).Width = 285
            Project_Info(k).Height = 20
            Project_Info(k).AutoEllipsis = True
            Project_Info(k).Font = RegularFont
            Project_Info(k).Text = "Project_Info(" & k & ")"

            ' Add to the form
            Me.Controls.Add(Project_Info(k))

        Next

        ' ======= Client Info =======

        Client_Info_Header.Top = pos_fix + 132
        Client_Info_Header.Left = pos_right
        Client_Info_Header.Font = BoldFont
        Client_Info_Header.Text = "Client Information:"
        Client_Info_Header.AutoSize = True
        Me.Controls.Add(Client_Info_Header)

        For k = 1 To 3

            ' Set properties
            Client_Info(k) = New Label
            Client_Info(k).Top = pos_fix + 132 + (k * 20)
            Client_Info(k).Left = pos_right
            Client_Info(k).Width = 285
            Client_Info(k).Height = 20
            Client_Info(k).AutoEllipsis = True
            Client_Info(k).Font = RegularFont
            Client_Info(k).Text = "Client_Info(" & k & ")"

            ' Add to the form
            Me.Controls.Add(Client_Info(k))

        Next

        ' ======= Path Info =======
        Path_Info_Header.Top = grid_height + 30
        Path_Info_Header.Left = pos_left
        Path_Info_Header.Font = BoldFont
        Path_Info_Header.Text = "Path:"
        Path_Info_Header.AutoSize = True
        Me.Controls.Add(Path_Info_Header)

        ' Read-only, borderless and multiline, so a long path wraps over the 50-pixel height and
        ' looks like a label but can still be selected.
        Path_Info.Top = grid_height + 30
        Path_Info.Left = pos_left + 50
        Path_Info.Height = 50
        Path_Info.Width = pos_right + 225
        Path_Info.TabStop = False
        Path_Info.ReadOnly = True
        Path_Info.BorderStyle = BorderStyle.None
        Path_Info.Multiline = True
        Path_Info.Font = RegularFont
        Path_Info.Text = "Full path of file name in system"
        Me.Controls.Add(Path_Info)

        ' ======= Buttons =======
        Dim Button_Name() As String = {"Remove Item", "Remove All", "Open", "Exit"}
        Dim Button_ToolTip() As String = {"Remove selected project from the list", _
                                            "Remove all project from the list", _
                                            "Open selected project", _
                                            "Exit without opening a project"}

        For k = 0 To 3

            ' Set properties
            Button(k) = New Button
            ' All four buttons sit at top 330, with lefts of 40, 165, 290 and 415 for k = 0 to 3.
            Button(k).Top = grid_height + 80
            Button(k).Left = pos_left + 25 + (125 * (k))
            Button(k).Width = 100
            Button(k).Height = 28
            Button(k).Font = RegularFont
            ' Button_Click dispatches on this caption, so changing a caption breaks its handling.
            Button(k).Text = Button_Name(k)
            Button(k).Name = Button_Name(k)
            ' Buttons start disabled; the grid event enables the first three, and Exit is enabled
            ' at the end of Load.
            Button(k).Enabled = False
            Dim ToolTip1 As New ToolTip()
            ToolTip1.SetToolTip(Button(k), Button_ToolTip(k))

            AddHandler Button(k).Click, AddressOf Button_Click

            ' Add to form
            Me.Controls.Add(Button(k))

        Next

        ' ======= Check Box =======
        CheckBox.Top = grid_height + 125
        CheckBox.Left = pos_left
        CheckBox.Font = RegularFont
        CheckBox.Text = "Always show Recent Projects window at startup"
        CheckBox.AutoSize = True

        ' Make it checked if the user asked for it
        Dim IsAlwaysShow As Integer = CInt(xDeclare.cVariables.Get_Base_Variable(57, 1, 0, 0))
        If IsAlwaysShow > 0 Then CheckBox.Checked = True

        Me.Controls.Add(CheckBox)

        ' ======= C1 FlexGrid ========
        With grid

            ' Set the grid size and location
            .Left = pos_left + 5
            .Top = pos_top + 20
            .Height = grid_height - pos_top
            .Width = pos_right - pos_left - 15

            ' Set grid properties
            .AllowEditing = False
            .BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.Fixed3D
            .FocusRect = FocusRectEnum.None
            .SelectionMode = SelectionModeEnum.Row
            .HighLight = HighLightEnum.Always
            ' Row 0 holds the titles and column 0 the row numbers; columns are "#", ID and
            ' Filename.
            .Rows.Fixed = 1
            .Rows.Count = 1
            .Cols.Fixed = 1
            .Cols.Count = 3
            .ExtendLastCol = True

            .Styles.EmptyArea.BackColor = Color.Transparent
            .Styles.EmptyArea.Border.Direction = BorderDirEnum.Both
            .Styles.EmptyArea.Border.Color = Me.BackColor

            ' Set font
            .Font = RegularFont

        End With

        ' Set column alignment
        grid.Cols(0).TextAlignFixed = TextAlignEnum.CenterCenter
        grid.Cols(0).TextAlign = TextAlignEnum.CenterCenter
        For j = 1 To 2
            grid.Cols(j).TextAlignFixed = TextAlignEnum.LeftCenter
            grid.Cols(j).TextAlign = TextAlignEnum.LeftCenter
        Next

        ' Hide some column:
        grid.Cols(1).Visible = False

        ' Add Titles
        grid(0, 0) = "#"
        grid(0, 1) = "ID"
        grid(0, 2) = "Filename"

        Dim Index As Integer = 0

        ' Add project names
        Call Get_Recents_Projects()
        ' BeginUpdate and EndUpdate hold back repainting while rows are added and columns sized.
        grid.BeginUpdate()
        For j = 1 To Projects(0).Count
            grid.Rows.Add()
            Index += 1
            ' The number j is the record's index in Projects; the Open button and the grid event
            ' turn this text back into that index.
            grid(Index, 0) = CStr(j)
            grid(Index, 1) = Projects(j).ID
            grid(Index, 2) = Projects(j).Filename
        Next
        grid.AutoSizeCols()
        grid.AutoSizeCols(2, 3, 10)
        grid.EndUpdate()

        Me.Controls.Add(grid)

        ' Adjust focus -- disable column header
        grid.Row = 0
        If grid.Rows.Count > 1 Then
            grid.Row = 1
        End If

        ' The grid event never changes Exit, so it is enabled here.
        Button(3).Enabled = True

    End Sub

    ' Get Recent Project List
    Private Sub Get_Recents_Projects()

        ' Element 0 of the returned list holds the count as text, and elements 1 to count hold one
        ' pipe-delimited record each.
        Dim ProjectList() As String = xDeclare.cUser_Defaults.Get_Recent_Projects_List()
        Dim ProjectCount As Integer = CInt(ProjectList(0))

        ' ReDim without Preserve drops the old records and sizes the array 0 to ProjectCount,
        ' leaving element 0 for the count.
        ReDim Projects(ProjectCount)

        ' Iterate thru each string
        For k = 1 To ProjectCount
            Dim ProjectString As String = ProjectList(k)

            Dim Character() As Char = {"|"c}
            ' The fields are ID, path, project name, number, description, date, address, client
            ' name, contact and client address. A record with fewer than ten fields raises
            ' IndexOutOfRangeException, and a non-numeric ID raises InvalidCastException.
            Dim ProjectParts() As String = ProjectString.Split(Character)

            Projects(k).ID = CInt(ProjectParts(0))
            Projects(k).Path = ProjectParts(1)
            ' The grid shows only this extracted name; the full path goes to Path_Info.
            Projects(k).Filename = xDeclare.cFile_Action.Extract_FileName(Projects(k).Path)
            Projects(k).pName = ProjectParts(2)
            Projects(k).pNumber = ProjectParts(3)
            Projects(k).pDescription = ProjectParts(4)
            Projects(k).pDate = ProjectParts(5)
            Projects(k).pAddress = ProjectParts(6)
            Projects(k).cName = ProjectParts(7)
            Projects(k).cContact = ProjectParts(8)
            Projects(k).cAddress = ProjectParts(9)
        Next

        Projects(0).Count = ProjectCount

    End Sub

    ' Remove an item from the list
    Private Function Remove_Item_From_List() As Boolean

        Dim IsSuccess As Boolean = False

        ' Row 0 is the title row, so the function returns False when no data row is current; this
        ' is what ends the Remove All loop.
        If grid.Row > 0 Then

            ' Get the record:
            Dim ID As Integer = CInt(grid(grid.Row, 1))
            ' The stored entry is deleted by its hidden ID before its grid row is removed.
            xDeclare.cUser_Defaults.Delete_Recent_Project(ID)
            grid.RemoveItem(grid.Row)
            IsSuccess = True
            ' Changing the column fires grid_AfterRowColChange, so the buttons and labels follow
            ' whatever row is current after the removal.
            grid.Col = 1
            grid.Col = 0
        End If

        Remove_Item_From_List = IsSuccess

    End Function

    ' Create Event for the buttons created above
    Private Sub Button_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim SelectedButton As New Button
        SelectedButton = CType(sender, Button)

        ' The dispatch matches the captions set from Button_Name in Load.
        Select Case SelectedButton.Text

            Case "Remove Item"

                ' Remove Project from the list
                Dim IsSuccess As Boolean = Remove_Item_From_List()

            Case "Remove All"

                Dim msg As String = "Remove all projects from the list.  Are you sure?"
                Dim ans As MsgBoxResult = MsgBox(msg, vbOKCancel Or vbAbortRetryIgnore Or vbQuestion, "Remove All Items")

                If ans = MsgBoxResult.Yes Then

                    ' Removes the current row over and over until Remove_Item_From_List reports
                    ' that no data row is current.
                    Do

                        Dim IsSuccess As Boolean = Remove_Item_From_List()

                        If IsSuccess = False Then

                            Exit Do

                        End If

                    Loop

                End If

            Case "Open"

                ' Find the selected file path
                Dim ID As Integer = CInt(grid(grid.Row, 0))
                If ID > 0 Then
                    Dim Path As String = Projects(ID).Path
                    ' The form closes only after a project has been opened from an existing file;
                    ' otherwise a message is shown and the dialog stays open.
                    Dim FileExsist As Boolean = xDeclare.cFile_Action.Check_If_File_Exsist(Path)
                    If FileExsist = True Then
                        Call xDeclare.cData_Action.New_Project(Path, False)
                        Me.Close()
                    Else
                        Dim msg As String = "Sorry.  The path of the project file requested in currently not available.  "
                        msg = msg & "If working from a server, make sure you have the necessary permission."
                        MsgBox(msg, MsgBoxStyle.Information, "Open Project")
                    End If
                End If

            Case "Exit"

                Me.Close()

        End Select

    End Sub


    ' Grid:


    ' Update information on Click
    Private Sub grid_AfterRowColChange(ByVal sender As System.Object, ByVal e As RangeEventArgs) Handles grid.AfterRowColChange

        ' Remove Item and Open need a data row to be current; Remove All needs at least one data
        ' row in the grid.
        If grid.Row > 0 Then
            Button(0).Enabled = True
        Else
            Button(0).Enabled = False
        End If

        If grid.Rows.Count > 1 Then
            Button(1).Enabled = True
        Else
            Button(1).Enabled = False
        End If

        If grid.Row > 0 Then
            Button(2).Enabled = True
        Else
            Button(2).Enabled = False
        End If

        ' Sets variables
        Dim ID As Integer = 0
        If grid.Row > 0 Then
            ID = CInt(grid(grid.Row, 0))
        End If
        Path_Info.Text = Projects(ID).Path
        Project_Info(1).Text = "Name: " & Projects(ID).pName
        Project_Info(2).Text = "Number: " & Projects(ID).pNumber
        Project_Info(3).Text = "Description: " & Projects(ID).pDescription
        Project_Info(4).Text = "Date: " & Projects(ID).pDate
        Project_Info(5).Text = "Address: " & Projects(ID).pAddress
        Client_Info(1).Text = "Name: " & Projects(ID).cName
        Client_Info(2).Text = "Contact: " & Projects(ID).cContact
        Client_Info(3).Text = "Address: " & Projects(ID).cAddress

    End Sub

    ' Form is closing
    Private Sub frmRecent_Projects_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        ' Runs on every close, whichever button or path closed the form, and stores 1 or 0 under
        ' the key read in Load.
        Dim Preference As Integer = 0
        If CheckBox.Checked = True Then Preference = 1
        Call xDeclare.cVariables.Set_Base_Variable(Preference, 57, 1, 0, 0)

    End Sub

    ' Form has closed
    Private Sub frmRecent_Projects_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

        ' Releases the form and the controls it created once it has closed.
        Me.Dispose()

    End Sub

#End Region


End Class
