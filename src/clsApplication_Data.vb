''' <summary>
''' Loads the application's configuration tables from an Access database into shared arrays for
''' menus, toolbar buttons, input and output forms, variables and labels, units and lists.
''' Load_Application_Data is the only entry point and runs seven loaders in turn. Each loader
''' queries one or two tables and gets back a flat ArrayList whose item 0 is the field count,
''' followed by every row's values in column order. It then walks that list with a running index and
''' copies the values into a structured array whose slot 0 usually holds a count, so real entries
''' start at index 1. Menu, toolbar and list entries are filtered through
''' cActivation.ValidateModuleCode on their mode code, and each loader catches its own exceptions,
''' logs them and sets Crash.
''' </summary>
Public Class clsApplication_Data

    Friend Sub Load_Application_Data(ByVal DatabasePath As String)

        Call AppLog.Add("")
        Call AppLog.Add("Load_Application_Data()...")
        Call AppLog.Add("..." & DatabasePath)
        ' None of these loaders reads an array filled by another one. Each swallows its own
        ' exception after setting Crash, so every loader runs even when an earlier one fails, and
        ' Crash has to be checked by the caller afterwards.
        Call Get_ToolButtonInfo_Structure(DatabasePath)         '   Parameters needed for dynamic menu upload
        Call Get_MenuInfo_Structure(DatabasePath)               '   Parameters needed for dynamic menu upload
        Call Get_InputInfo_Structure(DatabasePath)              '   Parameters needed for input interface upload
        Call Get_OutputInfo_Structure(DatabasePath)             '   Parameters needed for input interface upload
        Call Get_VariableInfo_Structure(DatabasePath)           '   Parameters for variable information
        Call Get_UnitsInfo_Structure(DatabasePath)              '   Parameters for Units of Measure
        Call Get_ListInfo_Structure(DatabasePath)               '   Parameters for Lists
    End Sub

    Private Sub Get_MenuInfo_Structure(ByVal DatabasePath As String)

        AppLog.Add("...Get_MenuInfo_Structure()")

        ' A one-slot array with Count -1 is set before the query, so a failure before the real
        ' ReDim leaves a marker that the menu did not load. A failure after the ReDim leaves the
        ' true row count in place instead.
        ReDim MenuInfo(1)
        MenuInfo(0).Count = -1
        Try
            Dim List As New ArrayList()
            Dim SQLstring As String = "SELECT *"
            SQLstring &= " FROM tMainMenu"
            SQLstring &= " ORDER BY fRank"
            ' The returned list holds the field count in item 0 and then all row values flattened
            ' in column order. The returned count is not used, because the row count is derived
            ' from the list.
            Dim Count As Integer = cDatabase.Load_ACCESS_Table_To_Array(DatabasePath, SQLstring, List)

            'The first value in the List array equals the number of variables queried
            'Set the array length of the second array equal to the number of sqlCommands returned
            Dim FieldCount As Integer = CInt(List.Item(0))
            ' Rows = (items - 1) / fields; for example, 13 fields and 2 rows give 27 items and (27
            ' - 1) / 13 = 2. A query with no rows gives 0 and an array holding only the count
            ' slot. The / operator yields a Double, so a field count of 0 produces a non-finite
            ' value, CInt raises, and the Catch handles it.
            Dim ArrayLength As Integer = CInt((List.Count - 1) / FieldCount)
            ReDim MenuInfo(ArrayLength)
            MenuInfo(0).Count = ArrayLength

            'Parse the data from the SQL query into the structured respective array 
            Dim a As Integer = 1
            ' Each row consumes exactly 13 values in the table's column order, so adding, removing
            ' or reordering tMainMenu columns shifts every later field. Visible is not read from a
            ' column; it is derived from the mode code below.
            For x As Integer = 1 To ArrayLength
                MenuInfo(x).ID = List.Item(a) : a += 1
                MenuInfo(x).Rank = List.Item(a) : a += 1
                MenuInfo(x).Level = List.Item(a) : a += 1
                MenuInfo(x).Style = List.Item(a) : a += 1
                MenuInfo(x).Text = List.Item(a) : a += 1
                MenuInfo(x).Name = List.Item(a) : a += 1
                MenuInfo(x).ImageID = List.Item(a) : a += 1
                MenuInfo(x).Mode = List.Item(a) : a += 1
                MenuInfo(x).ToolTipText = List.Item(a) : a += 1
                MenuInfo(x).Enabled = List.Item(a) : a += 1
                MenuInfo(x).Checked = List.Item(a) : a += 1
                MenuInfo(x).ShortCutCode = List.Item(a) : a += 1
                MenuInfo(x).ShortCutText = List.Item(a) : a += 1
                Dim Mode As String = MenuInfo(x).Mode
                ' A menu item is visible only when its mode code passes the activation check.
                MenuInfo(x).Visible = cActivation.ValidateModuleCode(Mode)
            Next

        Catch ex As Exception
            ' Failure is recorded only in Crash and the log. The exception is not rethrown, so
            ' Load_Application_Data goes on to the next loader with whatever this one filled
            ' before the error.
            Crash = True
            Call AppLog.Add("")
            Call AppLog.Add("=================================================")
            Call AppLog.Add("...Exception: " & ex.Message)
            Call AppLog.Add("...Problem with " & DatabasePath & ".")
            Call AppLog.Add("!!!CRITICAL ERROR.  APPLICATION WILL TERMINATE!!!")
            Call AppLog.Add("=================================================")
        End Try

    End Sub

    Private Sub Get_ToolButtonInfo_Structure(ByVal DatabasePath As String)

        AppLog.Add("...Get_ToolButtonInfo_Structure()")

        ' This uses the same sentinel as the menu loader: Count stays -1 only if the query or its
        ' shape fails before the real ReDim.
        ReDim ToolButtonInfo(1)
        ToolButtonInfo(0).Count = -1
        Try
            Dim List As New ArrayList()
            Dim SQLstring As String = "SELECT *"
            SQLstring &= " FROM  tToolbars "
            SQLstring &= " ORDER BY fRank"
            Dim Count As Integer = cDatabase.Load_ACCESS_Table_To_Array(DatabasePath, SQLstring, List)

            'The first value in the List array equals the number of variables queried
            'Set the array length of the second array equal to the number of sqlCommands returned
            Dim FieldCount As Integer = CInt(List.Item(0))
            Dim ArrayLength As Integer = CInt((List.Count - 1) / FieldCount)
            ReDim ToolButtonInfo(ArrayLength)
            ToolButtonInfo(0).Count = ArrayLength

            'Parse the data from the SQL query into the structured respective array 
            Dim a As Integer = 1
            ' Each toolbar row consumes 11 values. Checked is never read from the table and always
            ' starts False.
            For x As Integer = 1 To ArrayLength
                ToolButtonInfo(x).ID = List.Item(a) : a += 1
                ToolButtonInfo(x).Rank = List.Item(a) : a += 1
                ToolButtonInfo(x).ToolbarID = List.Item(a) : a += 1
                ToolButtonInfo(x).Style = List.Item(a) : a += 1
                ToolButtonInfo(x).Text = List.Item(a) : a += 1
                ToolButtonInfo(x).Name = List.Item(a) : a += 1
                ToolButtonInfo(x).ImageID = List.Item(a) : a += 1
                ToolButtonInfo(x).Mode = List.Item(a) : a += 1
                ToolButtonInfo(x).ToolTipText = List.Item(a) : a += 1
                ToolButtonInfo(x).Enabled = List.Item(a) : a += 1
                ToolButtonInfo(x).Visible = List.Item(a) : a += 1
                ToolButtonInfo(x).Checked = False
                Dim Mode As String = ToolButtonInfo(x).Mode
                ' The stored Visible flag can only be narrowed. A button hidden in the table stays
                ' hidden, and a visible one stays visible only if its mode code passes the
                ' activation check.
                If ToolButtonInfo(x).Visible Then
                    ToolButtonInfo(x).Visible = cActivation.ValidateModuleCode(Mode)
                End If
            Next

        Catch ex As Exception
            Crash = True
            Call AppLog.Add("")
            Call AppLog.Add("=================================================")
            Call AppLog.Add("...Exception: " & ex.Message)
            Call AppLog.Add("...Problem with " & DatabasePath & ".")
            Call AppLog.Add("!!!CRITICAL ERROR.  APPLICATION WILL TERMINATE!!!")
            Call AppLog.Add("=================================================")
        End Try

    End Sub

    Private Sub Get_InputInfo_Structure(ByVal DatabasePath As String)

        AppLog.Add("...Get_InputInfo_Structure()")

        ' InputInfo is not resized here, so its bounds must already cover every FormID and
        ' per-form row count in tInput. An index outside them raises and is caught below.
        Try
            Dim List As New ArrayList()
            Dim SQLstring As String = "SELECT *"
            SQLstring &= " FROM tInput"
            ' Sorting by form and then rank keeps each form's rows contiguous, which the idx reset
            ' below relies on.
            SQLstring &= " ORDER BY fFormID, fRank"

            Dim Count As Integer = cDatabase.Load_ACCESS_Table_To_Array(DatabasePath, SQLstring, List)

            'The first value in the List array equals the number of variables queried
            'Set the array length of the second array equal to the number of sqlCommands returned
            Dim FieldCount As Integer = CInt(List.Item(0))
            ' The row count is derived as in the menu loader; with 12 columns and 3 rows the list
            ' holds 37 items and (37 - 1) / 12 = 3.
            Dim ArrayLength As Integer = CInt((List.Count - 1) / FieldCount)

            'Parse the data from the SQL query into the structured respective array 
            Dim a As Integer = 1
            Dim FormIDOld As Integer = -1
            Dim idx As Integer = 1
            For x As Integer = 1 To ArrayLength
                ' Each row consumes 12 values: the first and third columns are skipped, the second
                ' is the form ID, and the remaining nine fill the entry. For the first row, a goes
                ' from 1 to 2, FormID is item 2, item 3 is skipped, Level is item 4 and VarID7 is
                ' item 12, which leaves a at 13 for the next row.
                a += 1
                Dim FormID As Integer = CInt(List.Item(a)) : a += 1
                ' FormIDOld starts at -1, so the first row always starts a new form, and each new
                ' form restarts its entries at slot 1.
                If FormID <> FormIDOld Then
                    idx = 1
                End If
                a += 1
                InputInfo(FormID, idx).Level = CInt(List.Item(a)) : a += 1
                InputInfo(FormID, idx).ArrayRef = CInt(List.Item(a)) : a += 1
                InputInfo(FormID, idx).VarID1 = CInt(List.Item(a)) : a += 1
                InputInfo(FormID, idx).VarID2 = CInt(List.Item(a)) : a += 1
                InputInfo(FormID, idx).VarID3 = CInt(List.Item(a)) : a += 1
                InputInfo(FormID, idx).VarID4 = CInt(List.Item(a)) : a += 1
                InputInfo(FormID, idx).VarID5 = CInt(List.Item(a)) : a += 1
                InputInfo(FormID, idx).VarID6 = CInt(List.Item(a)) : a += 1
                InputInfo(FormID, idx).VarID7 = CInt(List.Item(a)) : a += 1
                ' Zero VarIDs are filled down from the previous one, so values 5,0,8,0,0,0,0 for
                ' VarID1 to VarID7 become 5,5,8,8,8,8,8. A zero VarID1 stays zero and carries down
                ' through every later zero.
                If InputInfo(FormID, idx).VarID2 = 0 Then InputInfo(FormID, idx).VarID2 = InputInfo(FormID, idx).VarID1
                If InputInfo(FormID, idx).VarID3 = 0 Then InputInfo(FormID, idx).VarID3 = InputInfo(FormID, idx).VarID2
                If InputInfo(FormID, idx).VarID4 = 0 Then InputInfo(FormID, idx).VarID4 = InputInfo(FormID, idx).VarID3
                If InputInfo(FormID, idx).VarID5 = 0 Then InputInfo(FormID, idx).VarID5 = InputInfo(FormID, idx).VarID4
                If InputInfo(FormID, idx).VarID6 = 0 Then InputInfo(FormID, idx).VarID6 = InputInfo(FormID, idx).VarID5
                If InputInfo(FormID, idx).VarID7 = 0 Then InputInfo(FormID, idx).VarID7 = InputInfo(FormID, idx).VarID6
                ' Column 0 of each form holds its entry count. It is rewritten on every row, so it
                ' ends as that form's number of rows.
                InputInfo(FormID, 0).Count = idx
                FormIDOld = FormID

                idx += 1
            Next

        Catch ex As Exception
            Crash = True
            AppLog.Add("")
            AppLog.Add("=================================================")
            AppLog.Add("...Exception: " & ex.Message)
            AppLog.Add("...Problem with " & DatabasePath & ".")
            AppLog.Add("!!!CRITICAL ERROR.  APPLICATION WILL TERMINATE!!!")
            AppLog.Add("=================================================")
        End Try
    End Sub

    Private Sub Get_OutputInfo_Structure(ByVal DatabasePath As String)

        AppLog.Add("...Get_OutputInfo_Structure()")

        Try
            Dim List As New ArrayList()
            Dim SQLstring As String = "SELECT *"
            SQLstring &= " FROM tOutput"
            SQLstring &= " ORDER BY fFormID, fRank"

            Dim Count As Integer = cDatabase.Load_ACCESS_Table_To_Array(DatabasePath, SQLstring, List)

            'The first value in the List array equals the number of variables queried
            'Set the array length of the second array equal to the number of sqlCommands returned
            Dim FieldCount As Integer = CInt(List.Item(0))
            Dim ArrayLength As Integer = CInt((List.Count - 1) / FieldCount)

            'Parse the data from the SQL query into the structured respective array 
            Dim a As Integer = 1
            Dim FormIDOld As Integer = -1
            Dim idx As Integer = 1
            For x As Integer = 1 To ArrayLength
                ' Each output row consumes 11 values: the first and third columns are skipped, the
                ' second is the form ID, and Row through Style follow in column order. The input
                ' loader's rules apply here as well: forms must arrive contiguously, column 0
                ' holds the count, and OutputInfo must already be large enough.
                a += 1
                Dim FormID As Integer = CInt(List.Item(a)) : a += 1
                If FormID <> FormIDOld Then
                    idx = 1
                End If
                a += 1
                OutputInfo(FormID, idx).Row = CInt(List.Item(a)) : a += 1
                OutputInfo(FormID, idx).Col1 = CInt(List.Item(a)) : a += 1
                OutputInfo(FormID, idx).Col2 = CInt(List.Item(a)) : a += 1
                OutputInfo(FormID, idx).VarID = CInt(List.Item(a)) : a += 1
                OutputInfo(FormID, idx).ResultID = CInt(List.Item(a)) : a += 1
                OutputInfo(FormID, idx).UnitID = CInt(List.Item(a)) : a += 1
                OutputInfo(FormID, idx).Text = CStr(List.Item(a)) : a += 1
                OutputInfo(FormID, idx).Style = CInt(List.Item(a)) : a += 1
                OutputInfo(FormID, 0).Count = idx
                FormIDOld = FormID

                idx += 1
            Next


        Catch ex As Exception
            Crash = True
            AppLog.Add("")
            AppLog.Add("=================================================")
            AppLog.Add("...Exception: " & ex.Message)
            AppLog.Add("...Problem with " & DatabasePath & ".")
            AppLog.Add("!!!CRITICAL ERROR.  APPLICATION WILL TERMINATE!!!")
            AppLog.Add("=================================================")
        End Try
    End Sub

    Private Sub Get_VariableInfo_Structure(ByVal DatabasePath As String)

        AppLog.Add("...Get_VariableInfo_Structure()")

        ' The ReDim sits outside the Try and clears any earlier contents. Slot 0 holds the count,
        ' so variables and labels together can fill at most slots 1 to 700.
        ReDim VariableInfo(700)     'Variable limit currently set to a 700 variables.  Increase the limit by editing the array size indicated in the above code 
        Dim SQLstring As String = ""

        Try
            ''**** Get Variable Structue
            SQLstring = "SELECT *"
            SQLstring &= " FROM tVariables"
            SQLstring &= " ORDER BY fVarID"
            Dim List As New ArrayList()
            Dim Count As Integer = cDatabase.Load_ACCESS_Table_To_Array(DatabasePath, SQLstring, List)
            Dim FieldCount As Integer = CInt(List.Item(0))              'The first value in the List array equals the number of variables queried
            Dim ArrayLength As Integer = CInt((List.Count - 1) / FieldCount)            'Set the array length of the second array equal to the number of sqlCommands returned
            Dim idx As Integer = 1                                      'Assign a start index for the sqlCommands
            Dim VarID As Integer
            ' Each tVariables row consumes 12 values, with VarID first. RevVarID maps a VarID back
            ' to its slot x, so it must already be sized to hold the largest VarID.
            For x As Integer = 1 To ArrayLength
                VarID = CInt(List.Item(idx)) : idx += 1
                RevVarID(VarID) = x
                VariableInfo(x).VarID = VarID
                VariableInfo(x).LabelID = CInt(List.Item(idx)) : idx += 1
                VariableInfo(x).Rank = CInt(List.Item(idx)) : idx += 1
                VariableInfo(x).Name = CStr(List.Item(idx)) : idx += 1
                VariableInfo(x).VarType = CInt(List.Item(idx)) : idx += 1
                VariableInfo(x).DefValue = CStr(List.Item(idx)) : idx += 1
                VariableInfo(x).Mode = CStr(List.Item(idx)) : idx += 1
                VariableInfo(x).UnitID = CInt(List.Item(idx)) : idx += 1
                VariableInfo(x).ListID = CInt(List.Item(idx)) : idx += 1
                VariableInfo(x).Editable = CBool(List.Item(idx)) : idx += 1
                VariableInfo(x).Style = CInt(List.Item(idx)) : idx += 1
                VariableInfo(x).Visible = CBool(List.Item(idx)) : idx += 1
                ' Definition and Description start empty and are filled from the variable's label
                ' in the last pass.
                VariableInfo(x).Definition = ""
                VariableInfo(x).Description = ""
            Next
            ' Slot 0's VarID temporarily holds the number of variable rows, which the label loop
            ' uses as its offset.
            VariableInfo(0).VarID = ArrayLength

            ''**** Get Labels
            SQLstring = "SELECT *"
            SQLstring &= " FROM tLabels"
            SQLstring &= " ORDER BY fVarID"
            List = New ArrayList()
            Count = cDatabase.Load_ACCESS_Table_To_Array(DatabasePath, SQLstring, List)
            FieldCount = CInt(List.Item(0))                                         'The first value in the List array equals the number of variables queried
            ArrayLength = CInt((List.Count - 1) / FieldCount)                       'Set the array length of the second array equal to the number of sqlCommands returned
            idx = 1
            ' Labels are appended after the variables; with 40 variables and 5 labels they go to
            ' slots 41 to 45. Each tLabels row consumes 8 values.
            For x As Integer = VariableInfo(0).VarID + 1 To ArrayLength + VariableInfo(0).VarID
                VarID = CInt(List.Item(idx)) : idx += 1
                ' Labels share RevVarID with variables, so a label whose VarID equals a variable's
                ' VarID overwrites that variable's mapping.
                RevVarID(VarID) = x
                VariableInfo(x).VarID = VarID
                VariableInfo(x).Rank = CInt(List.Item(idx)) : idx += 1
                VariableInfo(x).Definition = CStr(List.Item(idx)) : idx += 1
                VariableInfo(x).Mode = CStr(List.Item(idx)) : idx += 1
                VariableInfo(x).UnitID = CInt(List.Item(idx)) : idx += 1
                VariableInfo(x).Style = CInt(List.Item(idx)) : idx += 1
                VariableInfo(x).Visible = CBool(List.Item(idx)) : idx += 1
                VariableInfo(x).Description = CStr(List.Item(idx)) : idx += 1
                ' LabelID 0 makes the final pass skip labels. A label's Name is its Definition
                ' with lbl_ in front, and its default value is the Definition itself.
                VariableInfo(x).LabelID = 0
                VariableInfo(x).Name = "lbl_" & VariableInfo(x).Definition
                VariableInfo(x).VarType = 0
                VariableInfo(x).DefValue = VariableInfo(x).Definition
                VariableInfo(x).ListID = 0
                VariableInfo(x).Editable = False
            Next
            ' Slot 0 now counts variables plus labels, and the final pass walks that combined
            ' range.
            VariableInfo(0).VarID += ArrayLength
            Dim Ref As Integer
            ' Each entry with a LabelID copies Definition and Description from whatever slot
            ' RevVarID holds for that ID, normally the label appended above. This pass must run
            ' after both loops so the mapping already points at the labels.
            For x As Integer = 1 To VariableInfo(0).VarID
                Ref = VariableInfo(x).LabelID
                If Ref > 0 Then
                    Dim k As Integer = RevVarID(Ref)
                    VariableInfo(x).Definition = VariableInfo(k).Definition
                    VariableInfo(x).Description = VariableInfo(k).Description
                End If
            Next

        Catch ex As Exception
            Crash = True
            AppLog.Add("")
            AppLog.Add("=================================================")
            AppLog.Add("...Exception: " & ex.Message)
            AppLog.Add("...Problem with " & DatabasePath & ".")
            AppLog.Add("!!!CRITICAL ERROR.  APPLICATION WILL TERMINATE!!!")
            AppLog.Add("=================================================")
        End Try
    End Sub

    Private Sub Get_UnitsInfo_Structure(ByVal DatabasePath As String)

        AppLog.Add("...Get_UnitsInfo_Structure()")

        Try
            Dim List As New ArrayList()
            Dim SQLstring As String = "SELECT *"
            SQLstring &= " FROM tUnits"
            SQLstring &= " ORDER BY fUnitID"

            Dim Count As Integer = cDatabase.Load_ACCESS_Table_To_Array(DatabasePath, SQLstring, List)

            'The first value in the List array equals the number of variables queried
            'Set the array length of the second array equal to the number of sqlCommands returned
            Dim FieldCount As Integer = CInt(List.Item(0))
            Dim ArrayLength As Integer = CInt((List.Count - 1) / FieldCount)

            ' The ReDim discards earlier units. Slot 0 holds the count, and units sit at slots 1
            ' to n in fUnitID order, not indexed by UnitID.
            ReDim UnitsInfo(ArrayLength)
            UnitsInfo(0).Count = ArrayLength

            'Parse the data from the SQL query into the structured respective array 
            Dim a As Integer = 1
            ' Each unit row consumes 14 values in column order. A value that cannot be converted
            ' to its target type raises, the Catch ends the load, and the remaining units are left
            ' unset.
            For x As Integer = 1 To ArrayLength
                UnitsInfo(x).UnitID = CInt(List.Item(a)) : a += 1
                UnitsInfo(x).Description = CStr(List.Item(a)) : a += 1
                UnitsInfo(x).BaseUnit = CStr(List.Item(a)) : a += 1
                UnitsInfo(x).BaseMin = CDbl(List.Item(a)) : a += 1
                UnitsInfo(x).BaseMax = CDbl(List.Item(a)) : a += 1
                UnitsInfo(x).BasePrecision = CInt(List.Item(a)) : a += 1
                UnitsInfo(x).Rounding = CInt(List.Item(a)) : a += 1
                UnitsInfo(x).SIUnit = CStr(List.Item(a)) : a += 1
                UnitsInfo(x).SIPrecision = CInt(List.Item(a)) : a += 1
                UnitsInfo(x).SIConversion = CDbl(List.Item(a)) : a += 1
                UnitsInfo(x).USUnit = CStr(List.Item(a)) : a += 1
                UnitsInfo(x).USPrecision = CInt(List.Item(a)) : a += 1
                UnitsInfo(x).USSoftConversion = CDbl(List.Item(a)) : a += 1
                UnitsInfo(x).USHardConversion = CDbl(List.Item(a)) : a += 1
            Next

        Catch ex As Exception
            Crash = True
            AppLog.Add("")
            AppLog.Add("=================================================")
            AppLog.Add("...Exception: " & ex.Message)
            AppLog.Add("...Problem with " & DatabasePath & ".")
            AppLog.Add("!!!CRITICAL ERROR.  APPLICATION WILL TERMINATE!!!")
            AppLog.Add("=================================================")
        End Try
    End Sub

    Private Sub Get_ListInfo_Structure(ByVal DatabasePath As String)

        AppLog.Add("...Get_ListInfo_Structure()")

        Try

            ''--- Load lists into arrays.  Determine the maximum ID for a list and create its array
            Dim List As ArrayList = New ArrayList()
            Dim SQL As String = "SELECT *"
            SQL &= " FROM tLists"
            ' Sorting by list and then rank makes each list's rows contiguous, so a change of
            ' ListID marks a new list in both passes.
            SQL &= " ORDER BY fListID, fRank"
            Dim X1 As Integer = cDatabase.Load_ACCESS_Table_To_Array(DatabasePath, SQL, List)
            Dim FieldCount As Integer = CInt(List.Item(0))
            Dim ArrayLength As Integer = CInt((List.Count - 1) / FieldCount)
            Dim Index As Integer
            Dim ListIDChk As Integer = -1
            Dim ListIDCount As Integer = 0
            Index = 1
            ' The first pass only counts distinct lists: each row is 5 values and the ListID is
            ' its second value, so ListIDs 4,4,7,9,9 give 3.
            For X As Integer = 1 To ArrayLength
                Dim ListID As Integer = CInt(List.Item(Index + 1)) : Index += 5
                If ListIDChk <> ListID Then
                    ListIDCount += 1
                    ListIDChk = ListID
                End If
            Next

            ' There is one slot per list plus slot 0 for the count. Slots follow list order, so a
            ' list's slot is its position rather than its ListID, which is kept in the ID field.
            ReDim ListInfo(ListIDCount)

            ListIDChk = -1

            ListIDCount = 0
            Index = 1
            Dim CurrentList As String = ""
            ' The second pass builds each list's text; the fourth value of a row is its mode code
            ' and the fifth is its item text.
            For X As Integer = 1 To ArrayLength
                Dim ListID As Integer = CInt(List.Item(Index + 1))
                If ListIDChk <> ListID Then
                    ListIDCount += 1
                    ListInfo(ListIDCount).List = ""
                    ListInfo(ListIDCount).Count = 0
                    ListIDChk = ListID
                End If
                ListInfo(ListIDCount).ID = ListID
                Dim Mode As String = CStr(List.Item(Index + 3))
                If cActivation.ValidateModuleCode(Mode) Then
                    ' Only items passing the activation check are joined with |, and the separator
                    ' is added only after the first accepted item. Items A, B, C with B rejected
                    ' give A|C and Count 2, and a list whose items are all rejected keeps an empty
                    ' string and Count 0.
                    If ListInfo(ListIDCount).Count > 0 Then ListInfo(ListIDCount).List &= "|"
                    ListInfo(ListIDCount).List &= CStr(List.Item(Index + 4))
                    ListInfo(ListIDCount).Count += 1
                End If
                Index += 5
            Next

            ' Slot 0's ID holds the number of lists found in the second pass.
            ListInfo(0).ID = ListIDCount

        Catch ex As Exception
            ' Nothing here stops the application; Crash is left for the caller to act on. Lists
            ' filled before the exception stay in place, and later slots keep whatever the ReDim
            ' gave them.
            Crash = True
            AppLog.Add("")
            AppLog.Add("=================================================")
            AppLog.Add("...Exception: " & ex.Message)
            AppLog.Add("...Problem with " & DatabasePath & ".")
            AppLog.Add("!!!CRITICAL ERROR.  APPLICATION WILL TERMINATE!!!")
            AppLog.Add("=================================================")
        End Try

    End Sub

End Class
