''' <summary>
''' Builds the main window's menu bar from the MenuInfo table and lets other code relabel, enable,
''' hide and list its items. Create_Main_Menu walks the table once to create items and separators
''' and nest them by level. A second pass then puts the level-0 items on one MenuStrip added to
''' frmMain. Items sit in myMenuItems at the same index as their MenuInfo row, so Modify_Menu_Item
''' and Disable_All_Results_Menus address them by row number. Clicks pass the item's Name to
''' Perform_Menu_Action, and View_Menu_Info flattens the built tree into a text list.
''' </summary>
Friend Class clsMainMenu
    Friend Enum Menu_Item
        File_Output_Text = mnuExport_Results
        Print = mnuPrint
    End Enum
    Private MainForm As Form = My.Forms.frmMain

    Private ImageList As ImageList = My.Forms.frmImages.IconList
    Private myMenuStrip As New MenuStrip
    Private myMenuItems() As ToolStripMenuItem
    Private myMenuSeparators() As ToolStripSeparator

    ''' <summary>
    ''' There is one strip per table row, used as that item's drop-down, so its children are added
    ''' into it.
    ''' </summary>
    Friend myContextMenuStrips() As ContextMenuStrip

    ''' <summary>
    ''' Get_Menu_List fills this in depth-first order; it stays Nothing until View_Menu_Info first
    ''' runs.
    ''' </summary>
    Private MenuItemList As List(Of ToolStripMenuItem)

    Friend Sub Initialize_Menubar()
        cAdmin.AppLog.Add("Initialize_Menubar()")

        ' MenuInfo(0).Count holds the row count, so an empty table leaves the form with no menu
        ' bar.
        If MenuInfo(0).Count > 0 Then
            Create_Main_Menu()
        End If

    End Sub

    Private Sub Create_Main_Menu()
        Dim J As Integer
        Dim xName As String
        ' ActiveArray(L) holds the row of the last entry seen at level L, for levels 0 to 5.
        Dim ActiveArray(5) As Integer
        Dim LevelNum As Integer

        ' The arrays are sized to the table's upper bound so that row J maps to index J; slot 0
        ' and rows that build nothing stay Nothing.
        ReDim myMenuItems(UBound(MenuInfo))
        ReDim myMenuSeparators(UBound(MenuInfo))
        ReDim myContextMenuStrips(UBound(MenuInfo))

        ' This will be called once each time the project file is loaded, basically

        For J = 1 To UBound(MenuInfo)
            ' A level outside 0 to 5 ends the whole build, so no row after it is created either.
            If MenuInfo(J).Level < 0 OrElse MenuInfo(J).Level > 5 Then
                Exit For
            End If

            xName = MenuInfo(J).Text

            If MenuInfo(J).Style = MenuStyles.mnuItem Then
                LevelNum = (MenuInfo(J).Level)

                Select Case LevelNum
                    Case 0
                        ActiveArray(LevelNum) = J
                        myMenuItems(J) = New ToolStripMenuItem(xName)
                    Case Else
                        ActiveArray(LevelNum) = J
                        myMenuItems(J) = New ToolStripMenuItem(xName)
                        ' A nested item attaches to the latest entry one level up. For example,
                        ' rows 3 (level 0), 4 (level 1), 5 (level 2) and 6 (level 1) put 4 and 6
                        ' under 3 and put 5 under 4.
                        myMenuItems(ActiveArray(LevelNum - 1)).DropDownItems.Add(myMenuItems(J))
                End Select

                myContextMenuStrips(J) = New ContextMenuStrip()
                myMenuItems(J).DropDown = myContextMenuStrips(J)

                ' The handler is attached at every level, so clicking a parent item also reaches
                ' Menu_Item_Click.
                AddHandler myMenuItems(J).Click, AddressOf Menu_Item_Click

                If MenuInfo(J).ImageID > 0 Then
                    myMenuItems(J).Image = ImageList.Images.Item(MenuInfo(J).ImageID)
                End If

                myMenuItems(J).Name = MenuInfo(J).Name
                myMenuItems(J).ToolTipText = MenuInfo(J).ToolTipText
                myMenuItems(J).Enabled = MenuInfo(J).Enabled
                myMenuItems(J).Checked = MenuInfo(J).Checked

                If MenuInfo(J).ShortCutCode > 0 Then
                    myMenuItems(J).ShortcutKeys = MenuInfo(J).ShortCutCode
                    myMenuItems(J).ShortcutKeyDisplayString = MenuInfo(J).ShortCutText
                End If

                myMenuItems(J).Visible = MenuInfo(J).Visible
                ' The tag holds the row and mode as "J|Mode", for example "12|3"; View_Menu_Info
                ' prints it.
                myMenuItems(J).Tag = CStr(J) & "|" & CStr(MenuInfo(J).Mode)

            ElseIf MenuInfo(J).Style = MenuStyles.mnuSeparator Then
                LevelNum = MenuInfo(J).Level

                Select Case LevelNum
                    Case 0
                        ' A level-0 separator creates no control but still becomes the current
                        ' level-0 entry.
                        ActiveArray(LevelNum) = J
                    Case Else
                        myMenuSeparators(J) = New ToolStripSeparator

                        myMenuItems(ActiveArray(LevelNum - 1)).DropDownItems.Add(myMenuSeparators(J))

                        ActiveArray(LevelNum) = J
                End Select

                If myMenuSeparators(J) IsNot Nothing Then
                    myMenuSeparators(J).Visible = MenuInfo(J).Visible
                End If
            End If

        Next

        ' This is a second pass.  It goes through and only sets the Top Level Menus
        For J = 1 To UBound(MenuInfo)
            ' Level-0 items are added only after all children are attached, and in table order.
            If MenuInfo(J).Level = 0 AndAlso myMenuItems(J) IsNot Nothing Then
                myMenuStrip.Items.Add(myMenuItems(J))
            End If
        Next J

        myMenuStrip.ShowItemToolTips = True

        MainForm.Controls.Add(myMenuStrip)
    End Sub

    Friend Sub Enable_Disable(ByVal Status As Boolean)
        myMenuStrip.Enabled = Status
    End Sub

    ''' <summary>
    ''' Greys out the results-related items. Each call passes False for enabled and True for
    ''' visible, and the default Check of False also clears any check mark. The PrintInfo export and
    ''' print fields are emptied next to their items, and toolbar button 6 is disabled as well.
    ''' </summary>
    Friend Sub Disable_All_Results_Menus()
        'myMenuItems - set at initialization
        ' SUB MENU ITEMS

        'MENU ITEM - View
        'MENU ITEM - Export
        'MENU ITEM - Import

        Modify_Menu_Item(54, "", False, True)   'Unplot_Clear
        Modify_Menu_Item(56, "", False, True)   'Delete_Plotted
        Modify_Menu_Item(58, "", False, True)   'Unplot_Polygons
        Modify_Menu_Item(59, "", False, True)   'Delete_Polygons
        Modify_Menu_Item(60, "", False, True)   'Delete_All  'Add to Delete Menu

        Modify_Menu_Item(67, "", False, True)   'Import_Image 'Added 07/29/2009

        Modify_Menu_Item(63, "", False, True)   'Export_Results
        Modify_Menu_Item(62, "", False, True)   'Export_Image

        Modify_Menu_Item(65, "", False, True)   'View Summary
        Modify_Menu_Item(68, "", False, True)   'View Job

        Modify_Menu_Item(69, "", False, True)   '69 Config Image
        Modify_Menu_Item(71, "", False, True)   '71 Config Results
        Modify_Menu_Item(72, "", False, True)   '72 Config Tools
        Modify_Menu_Item(73, "", False, True)   '73 Config Site  'Add to Config Menu

        Modify_Menu_Item(75, "", False, True)   '75 Pick_TBD  'Add to Pick Menu

        PrintInfo.Export_Text = ""
        ' Items 24, 25, 26 and 30 also have their text reset to fixed labels.
        Modify_Menu_Item(24, "All Results...", False, True)
        Modify_Menu_Item(25, "Results...", False, True)

        PrintInfo.Export_Image = ""
        Modify_Menu_Item(26, "Graph...", False, True)

        PrintInfo.Form = ""
        PrintInfo.Topic = ""
        cMainMenu.Modify_Menu_Item(30, "Print...", False, True)

        cToolbar.Modify_Toolbar_Button(6, "Print...", 0, False, True, False)
    End Sub

    ''' <summary>
    ''' An empty Text keeps the current label, but Enabled, Visible and Checked are always
    ''' overwritten, so omitting Check unchecks the item.
    ''' </summary>
    Friend Sub Modify_Menu_Item(ByVal ID As Integer, Optional ByVal Text As String = "", Optional ByVal EnabledStatus As Boolean = True, Optional ByVal Visibility As Boolean = True, Optional ByVal Check As Boolean = False)
        ' Any failure, such as an ID outside the array or a row with no built item, is caught
        ' here; the only sign is a beep in DevMode.
        Try
            ' For clarity
            If Len(Text) > 0 Then
                myMenuItems(ID).Text = Text
            End If

            myMenuItems(ID).Enabled = EnabledStatus
            myMenuItems(ID).Visible = Visibility
            myMenuItems(ID).Checked = Check
        Catch ex As Exception
            If cAdmin.DevMode Then
                Beep()
            End If
        End Try
    End Sub

    Private Sub Menu_Item_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' sender should be the clicked sub-level menu item
        Dim MyMenu As New ToolStripMenuItem

        ' Name comes from MenuInfo(J).Name, so it is the key that Perform_Menu_Action receives,
        ' with -1 as its second argument.
        MyMenu = CType(sender, ToolStripMenuItem)

        Perform_Menu_Action(MyMenu.Name, -1)
    End Sub

    ''' <summary>
    ''' Rebuilds MenuItemList from scratch on each call, starting from every top-level item.
    ''' </summary>
    Private Sub Get_Menu_List()
        Dim myMenu As ToolStripItem

        MenuItemList = New List(Of ToolStripMenuItem)

        For Each myMenu In myMenuStrip.Items
            Get_Sub_Menu_List(CType(myMenu, ToolStripMenuItem), MenuItemList)
        Next
    End Sub

    Private Sub Get_Sub_Menu_List(ByVal CurrentItem As ToolStripMenuItem, ByRef MenuItemList As List(Of ToolStripMenuItem))
        Dim myItem As ToolStripItem

        ' Each parent is added before its children, which gives a pre-order list; the type test
        ' below skips separators.
        MenuItemList.Add(CurrentItem)


        For Each myItem In CurrentItem.DropDownItems
            If TypeOf myItem Is ToolStripMenuItem Then
                Get_Sub_Menu_List(CType(myItem, ToolStripMenuItem), MenuItemList)
            End If
        Next
    End Sub

    Friend Sub View_Menu_Info()
        Dim xInfo As String

        Get_Menu_List()

        xInfo = ""
        xInfo = xInfo & "Menu Info > TAG: NAME: TEXT" & vbCrLf
        xInfo = xInfo & "-------------------------------------------" & vbCrLf

        For Each MenuItem As ToolStripMenuItem In MenuItemList
            ' Each line shows the tag set at build time, the item's name and its current text.
            xInfo = xInfo & MenuItem.Tag.ToString & ": " & MenuItem.Name & ": " & MenuItem.Text & vbCrLf
        Next

        xInfo = xInfo & vbCrLf
        xInfo = xInfo & "LIST ALSO DISPLAYED IN IMMEDIATE WINDOW"

        MessageBox.Show(xInfo, "Menu Info")
    End Sub

End Class
