Friend Class clsToolBars
    ''' <summary>
    ''' Values can be used wherever a button ID is expected.
    ''' </summary>
    Friend Enum Button
        Print = btnPrint
    End Enum
    ''' <summary>Image IDs; 0 keeps the button's current image.</summary>
    Friend Enum Toolbar_Item
        Print = 0
    End Enum

    ''' <summary>
    ''' The toolbars are added to this form's Controls at the end of Build_Toolbars.
    ''' </summary>
    Dim MainForm As Windows.Forms.Form = frmMain
    ''' <summary>
    ''' Images are looked up by ImageID when a button is built and when Modify_Toolbar_Button
    ''' receives an ImageID above 0.
    ''' </summary>
    Dim ImageList As Windows.Forms.ImageList = frmImages.IconList
    ''' <summary>
    ''' These item arrays are indexed by the same index as ToolButtonInfo. A slot stays Nothing when
    ''' its entry has a different style.
    ''' </summary>
    Dim myToolStripButtons() As Windows.Forms.ToolStripButton
    ''' <summary>
    ''' Modify_Toolbar_Combobox relies on the separator for the combobox at index ID sitting at
    ''' index ID-1.
    ''' </summary>
    Dim myToolbarSeparators() As Windows.Forms.ToolStripSeparator
    Friend myComboBox() As Windows.Forms.ToolStripComboBox
    ''' <summary>
    ''' Only one label and one units combobox are kept. If several entries have these styles, the
    ''' last one built is stored here.
    ''' </summary>
    Dim myUnitsLabel As Windows.Forms.ToolStripLabel
    Dim myUnitsComboBox As Windows.Forms.ToolStripComboBox
    Dim myButtonList As New ArrayList
    ''' <summary>
    ''' Upper bound 2 gives slots 0 to 2. Only slots 1 and 2 are ever created and shown.
    ''' </summary>
    Dim Toolbar(2) As Windows.Forms.ToolStrip
    ''' <summary>
    ''' A slot is set to True when at least one ToolButtonInfo entry targets that toolbar. Only such
    ''' toolbars are docked onto the form.
    ''' </summary>
    Dim ToolbarExist() As Boolean = {False, False, False}
    ''' <summary>
    ''' Holds the last applied units name, so Selected_Units_Changed refreshes only on a real
    ''' change.
    ''' </summary>
    Dim Old_Design_Units As String = ""

    Friend Sub Initialize_Toolbars()
        cAdmin.AppLog.Add("Initialize_Toolbars()")

        ' Entry 0 acts as a header whose Count gives the number of entries. The real entries start
        ' at index 1, and nothing is built when Count is 0.
        If ToolButtonInfo(0).Count > 0 Then

            ' A ToolbarID other than 1 or 2 sets no flag here. Build_Toolbars loops to UBound
            ' rather than Count.
            For i As Integer = 1 To ToolButtonInfo(0).Count
                If ToolButtonInfo(i).ToolbarID = 1 Then ToolbarExist(1) = True
                If ToolButtonInfo(i).ToolbarID = 2 Then ToolbarExist(2) = True
            Next i

            Build_Toolbars()
        End If

    End Sub

    ''' <summary>
    ''' Build_Toolbars must have run first, since it creates both ToolStrip objects. It creates both
    ''' even when a toolbar is never docked.
    ''' </summary>
    Friend Sub Enable_Disable_Toolbars(Status As Boolean)
        Toolbar(1).Enabled = Status
        Toolbar(2).Enabled = Status
    End Sub

    Friend Sub Disable_All_Results_Buttons()
        'buttons min max prev next
        Modify_Toolbar_Button(15, "", 0, False, True, False)
        ' Each call disables the button but leaves it visible and unchecked. The empty text and
        ' image 0 keep its tooltip and image.
        Modify_Toolbar_Button(17, "", 0, False, True, False)
        Modify_Toolbar_Button(18, "", 0, False, True, False)
        Modify_Toolbar_Button(19, "", 0, False, True, False)

        Modify_Toolbar_Button(26, "", 0, False, True, False)
        Modify_Toolbar_Button(22, "", 0, False, True, False)
        Modify_Toolbar_Button(21, "", 0, False, True, False)
        Modify_Toolbar_Button(24, "", 0, False, True, False)

        Modify_Toolbar_Button(27, "", 0, False, True, False)
        Modify_Toolbar_Button(28, "", 0, False, True, False)
        Modify_Toolbar_Button(30, "", 0, False, True, False)
        Modify_Toolbar_Button(31, "", 0, False, True, False)

        Modify_Toolbar_Button(32, "", 0, False, True, False)
        Modify_Toolbar_Button(34, "", 0, False, True, False)
        'comboboxes
        Modify_Toolbar_Combobox(52, False, False)
        ' Together with the call for 52, these hide and disable the four result comboboxes and
        ' their leading separators.
        Modify_Toolbar_Combobox(54, False, False)
        Modify_Toolbar_Combobox(56, False, False)
        Modify_Toolbar_Combobox(58, False, False)

    End Sub

    ''' <summary>
    ''' Text and image change only when supplied. Enabled, Visible and Checked are always
    ''' overwritten, so a call with defaults, such as Modify_Toolbar_Button(15), enables, shows and
    ''' unchecks button 15.
    ''' </summary>
    Friend Sub Modify_Toolbar_Button(ID As Integer, Optional Text As String = "", Optional ImageID As Integer = 0, Optional EnabledStatus As Boolean = True, Optional Visibility As Boolean = True, Optional Check As Boolean = False)
        ' An ID whose slot is empty or out of range throws and is swallowed. Steps before the
        ' failing one stay applied.
        Try

            If ImageID > 0 Then myToolStripButtons(ID).Image = ImageList.Images(ImageID)
            ' Text goes to the tooltip because buttons are built with the image-only display
            ' style.
            If Len(Text) > 0 Then myToolStripButtons(ID).ToolTipText = Text
            myToolStripButtons(ID).Enabled = EnabledStatus
            myToolStripButtons(ID).Visible = Visibility
            myToolStripButtons(ID).Checked = Check

        Catch ex As Exception
            If cAdmin.DevMode Then Beep()
        End Try

    End Sub

    Friend Sub Modify_Toolbar_Combobox(ID As Integer, Optional EnabledStatus As Boolean = True, Optional Visibility As Boolean = True)
        Try

            myComboBox(ID).Enabled = EnabledStatus
            myComboBox(ID).Visible = Visibility
            ' The separator just before the combobox follows its visibility. For example, combobox
            ' 52 hides separator 51.
            myToolbarSeparators(ID - 1).Visible = Visibility

        Catch ex As Exception
            If cAdmin.DevMode Then Beep()
        End Try
    End Sub

    Private Sub Build_Toolbars()
        ' Sizing to UBound lets index i address the item built from ToolButtonInfo(i).
        ReDim myToolStripButtons(UBound(ToolButtonInfo))
        ReDim myToolbarSeparators(UBound(ToolButtonInfo))
        ReDim myComboBox(UBound(ToolButtonInfo))
        Toolbar(1) = New ToolStrip
        Toolbar(2) = New ToolStrip
        Dim id As Integer = 0
        Try
            ' Starts at 1 to skip the header entry. Entries whose Style matches no case add
            ' nothing.
            For i As Integer = 1 To UBound(ToolButtonInfo)
                Dim iToolbar As Integer = ToolButtonInfo(i).ToolbarID
                id = i
                Select Case ToolButtonInfo(i).Style
                    Case ButtonStyle.PushButton

                        myToolStripButtons(i) = New ToolStripButton
                        myToolStripButtons(i).Name = ToolButtonInfo(i).Name
                        myToolStripButtons(i).Text = ToolButtonInfo(i).Text
                        myToolStripButtons(i).Image = ImageList.Images(ToolButtonInfo(i).ImageID)
                        myToolStripButtons(i).ToolTipText = ToolButtonInfo(i).ToolTipText
                        myToolStripButtons(i).Enabled = ToolButtonInfo(i).Enabled
                        myToolStripButtons(i).Checked = ToolButtonInfo(i).Checked
                        myToolStripButtons(i).DisplayStyle = ToolStripItemDisplayStyle.Image
                        ' The Tag has the form index|toolbar|mode. For example, entry 15 on
                        ' toolbar 1 with mode M gives "15|1|M", which View_Toolbar_Info prints
                        ' under ID|TOOLBAR|MODE.
                        myToolStripButtons(i).Tag = CStr(i) & "|" & CStr(iToolbar) & "|" & ToolButtonInfo(i).Mode
                        myToolStripButtons(i).Visible = ToolButtonInfo(i).Visible

                        ' Every button shares one handler, which dispatches by the button's Name.
                        AddHandler myToolStripButtons(i).Click, AddressOf Button_Click

                        ' A ToolbarID other than 1 or 2 throws here. The outer Catch then ends the
                        ' loop, so later entries are not built, but the toolbars are still docked
                        ' below.
                        Toolbar(iToolbar).Items.Add(myToolStripButtons(i))


                    Case ButtonStyle.Separator

                        myToolbarSeparators(i) = New ToolStripSeparator
                        myToolbarSeparators(i).Name = ToolButtonInfo(i).Name
                        myToolbarSeparators(i).Visible = ToolButtonInfo(i).Visible
                        myToolbarSeparators(i).Tag = CStr(i) & "|" & CStr(iToolbar) & "|" & ToolButtonInfo(i).Mode

                        Toolbar(iToolbar).Items.Add(myToolbarSeparators(i))

                    Case ButtonStyle.ComboBox

                        myComboBox(i) = New ToolStripComboBox
                        myComboBox(i).Name = ToolButtonInfo(i).Name
                        myComboBox(i).Text = ToolButtonInfo(i).Text
                        myComboBox(i).ToolTipText = ToolButtonInfo(i).ToolTipText
                        myComboBox(i).Tag = CStr(i) & "|" & CStr(iToolbar) & "|" & ToolButtonInfo(i).Mode
                        myComboBox(i).FlatStyle = FlatStyle.Standard
                        myComboBox(i).DropDownStyle = ComboBoxStyle.DropDownList
                        myComboBox(i).Sorted = False
                        ' The width scales with DPI_Correction while the height stays 25. For
                        ' example, a correction of 1.5 gives a width of 150.
                        Dim x As Integer = CInt(100 * cAdmin.DPI_Correction)
                        myComboBox(i).Size = New Size(x, 25)
                        myComboBox(i).Visible = ToolButtonInfo(i).Visible
                        myComboBox(i).Enabled = ToolButtonInfo(i).Enabled

                        ' The four known result comboboxes each get one starting item and their
                        ' own width. Both 52 and 56 use a base width of 150.
                        Select Case i
                            Case 52
                                myComboBox(i).Items.Add("Pile")
                                x = CInt(150 * cAdmin.DPI_Correction)
                                myComboBox(i).Size = New Size(x, 25)
                            Case 54
                                myComboBox(i).Items.Add("Stress")
                                x = CInt(100 * cAdmin.DPI_Correction)
                                myComboBox(i).Size = New Size(x, 25)
                            Case 56
                                myComboBox(i).Items.Add("All Layers")
                                x = CInt(150 * cAdmin.DPI_Correction)
                                myComboBox(i).Size = New Size(x, 25)
                            Case 58
                                myComboBox(i).Items.Add("Initial")
                                x = CInt(100 * cAdmin.DPI_Correction)
                                myComboBox(i).Size = New Size(x, 25)
                        End Select

                        ' This is set before the handler is attached, so the first selection does
                        ' not run Selected_Combobox_Changed. A combobox with no items throws here
                        ' and ends the build loop.
                        myComboBox(i).SelectedIndex = 0
                        AddHandler myComboBox(i).SelectedIndexChanged, AddressOf Selected_Combobox_Changed

                        Toolbar(iToolbar).Items.Add(myComboBox(i))

                    Case ButtonStyle.label
                        myUnitsLabel = New ToolStripLabel
                        myUnitsLabel.Name = ToolButtonInfo(i).Name
                        myUnitsLabel.Text = ToolButtonInfo(i).Text
                        myUnitsLabel.ToolTipText = ToolButtonInfo(i).ToolTipText
                        myUnitsLabel.Tag = CStr(i) & "|" & CStr(iToolbar) & "|" & ToolButtonInfo(i).Mode

                        Toolbar(iToolbar).Items.Add(myUnitsLabel)

                    Case ButtonStyle.UnitsCombobox

                        myUnitsComboBox = New ToolStripComboBox
                        myUnitsComboBox.Name = ToolButtonInfo(i).Name
                        myUnitsComboBox.Text = ToolButtonInfo(i).Text
                        myUnitsComboBox.ToolTipText = ToolButtonInfo(i).ToolTipText
                        myUnitsComboBox.Tag = CStr(i) & "|" & CStr(iToolbar) & "|" & ToolButtonInfo(i).Mode
                        myUnitsComboBox.FlatStyle = FlatStyle.Standard
                        myUnitsComboBox.DropDownStyle = ComboBoxStyle.DropDownList
                        myUnitsComboBox.Sorted = False
                        Dim x As Integer = CInt(100 * cAdmin.DPI_Correction)
                        myUnitsComboBox.Size = New Size(x, 25)
                        myUnitsComboBox.Items.Add("SI")
                        myUnitsComboBox.Items.Add("Customary US")
                        ' "Base" is added only when this module check passes, so the list holds 2
                        ' or 3 items. Set_Design_Units uses the same check before selecting index
                        ' 2.
                        If cActivation.ValidateModuleCode("X") Then myUnitsComboBox.Items.Add("Base")
                        myUnitsComboBox.MaxDropDownItems = 3
                        ' No item is selected yet; Set_Design_Units makes the first selection.
                        AddHandler myUnitsComboBox.SelectedIndexChanged, AddressOf Selected_Units_Changed

                        Toolbar(iToolbar).Items.Add(myUnitsComboBox)

                End Select
            Next i


        Catch ex As Exception
            ' An exception stops building at the entry that failed.
            If cAdmin.DevMode Then Beep()
        End Try

        ' Toolbar 2 is added before toolbar 1. WinForms docks later-added controls first, so
        ' toolbar 1 sits above toolbar 2.
        If ToolbarExist(2) Then
            Toolbar(2).Dock = DockStyle.Top
            ' AutoSize is turned off so the scaled fixed height of 30 takes effect.
            Toolbar(2).AutoSize = False
            Toolbar(2).Height = CInt(30 * cAdmin.DPI_Correction)
            MainForm.Controls.Add(Toolbar(2))
        End If

        If ToolbarExist(1) Then
            Toolbar(1).Dock = DockStyle.Top
            Toolbar(1).AutoSize = False
            Toolbar(1).Height = CInt(30 * cAdmin.DPI_Correction)
            MainForm.Controls.Add(Toolbar(1))
        End If

    End Sub

    ''' <summary>
    ''' The button stays disabled while its action runs, which blocks repeated clicks. Its Name,
    ''' taken from ToolButtonInfo, selects the action.
    ''' </summary>
    Private Sub Button_Click(sender As System.Object, e As System.EventArgs)
        Dim myButton As New ToolStripButton
        myButton = CType(sender, System.Windows.Forms.ToolStripButton)
        myButton.Enabled = False
        Perform_Menu_Action(myButton.Name, -1)
        myButton.Enabled = True
    End Sub

    Private Sub Selected_Combobox_Changed(sender As System.Object, e As System.EventArgs)
        ' Selection changes made while Initializing_Output is set do not trigger a refresh.
        If Initializing_Output Then Exit Sub

        frmWait.Show_Form("Updating results", "")
        ' DoEvents lets the wait form paint before the blocking refresh starts.
        My.Application.DoEvents()

        Dim oCombobox As New ToolStripComboBox
        oCombobox = CType(sender, System.Windows.Forms.ToolStripComboBox)
        ' The selected index and the combobox's Name tell Refresh_Forms what to show.
        Dim env As Integer = oCombobox.SelectedIndex

        cForm_Action.Refresh_Forms(oCombobox.Name, env)

        ' Both toolbars end up enabled after every refresh, whatever state they had before.
        Enable_Disable_Toolbars(True)

        frmWait.Hide_Form()
        My.Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Accepts a units name or its index as text. For example, "2" or "Base" gives Base only when
    ''' module X validates, and SI otherwise; any unknown value gives SI. The chosen name is
    ''' returned.
    ''' </summary>
    Friend Function Set_Design_Units(Units As Object) As String
        Dim iUnits As String = ""
        Dim iID As Integer = 0
        Dim sUnits As String = CStr(Units)

        Select Case sUnits
            Case "Customary US", "1"
                iUnits = "Customary US"
                iID = 1
            Case "Base", "2"
                If cActivation.ValidateModuleCode("X") Then
                    iUnits = "Base"
                    iID = 2
                Else
                    iUnits = "SI"
                    iID = 0
                End If
            Case Else
                iUnits = "SI"
                iID = 0
        End Select

        ' This is stored before the combobox index is set, so the change event raised below finds
        ' no difference and skips the refresh. It still updates Design_Units.
        Old_Design_Units = iUnits

        Set_Design_Units = iUnits
        ' The units combobox must already exist. Setting the index it already has raises no change
        ' event.
        myUnitsComboBox.SelectedIndex = iID

    End Function

    Private Sub Selected_Units_Changed(sender As System.Object, e As System.EventArgs)
        ' Indexes 0, 1 and 2 match the item order built in Build_Toolbars. An index of -1 leaves
        ' Name unchanged.
        Design_Units.ID = myUnitsComboBox.SelectedIndex
        Select Case Design_Units.ID
            Case 0
                Design_Units.Name = "SI"
            Case 1
                Design_Units.Name = "Customary US"
            Case 2
                Design_Units.Name = "Base"
        End Select
        cVariables.Set_Base_Variable(Design_Units.Name, 10, 1, 0, 1)

        ' The forms are refreshed only when the units actually differ from the last applied ones.
        If Old_Design_Units <> Design_Units.Name Then
            My.Application.DoEvents()
            frmWait.Show_Form("Updating results and data", "")
            My.Application.DoEvents()

            Enable_Disable_Toolbars(False)
            My.Application.DoEvents()
            cForm_Action.Refresh_Forms("Units", 0)
            Enable_Disable_Toolbars(True)
            My.Application.DoEvents()
            frmWait.Hide_Form()
            My.Application.DoEvents()
        End If

        myUnitsComboBox.Enabled = False
        myUnitsComboBox.Enabled = True

        Old_Design_Units = Design_Units.Name

    End Sub

    ''' <summary>
    ''' The list is rebuilt on every call. It holds toolbar 1's items and then toolbar 2's, in the
    ''' order they were added, each as "tag: name: text".
    ''' </summary>
    Sub Get_Toolbarbutton_List()
        myButtonList.Clear()

        For j As Integer = 1 To 2
            For Each item As ToolStripItem In Toolbar(j).Items
                Dim sInfo As String = ""
                ' Every item created in Build_Toolbars has a Tag, so ToString has a value here.
                sInfo &= item.Tag.ToString & ": " 'id
                sInfo &= item.Name & ": "  'name
                sInfo &= item.Text  'text

                myButtonList.Add(sInfo)
            Next
        Next
    End Sub

    Friend Sub View_Toolbar_Info()
        ' Refreshes myButtonList so the message reflects the current toolbar items.
        Get_Toolbarbutton_List()
        Dim sValue As Object
        Dim sMessage As String = ""

        sMessage &= "Toolbars Info > ID|TOOLBAR|MODE: NAME: TEXT" & vbNewLine
        sMessage &= "---------------------------------------------------------------" & vbNewLine
        For Each sValue In myButtonList
            sMessage &= sValue.ToString & vbNewLine
        Next
        sMessage &= vbNewLine
        sMessage &= "LIST ALSO DISPLAYED IN IMMEDIATE WINDOW"
        MessageBox.Show(sMessage, "Toolbars Info")

    End Sub

End Class
