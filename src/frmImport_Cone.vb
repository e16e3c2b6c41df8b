''' <summary>
''' Reads the SPT/CPT lines that clsData_Action.Import_Cone_Data put in Cone_Data (item 0 is the
''' path) and stores them as the cone data of group 191. The lines are those Export_CPT writes:
''' "Name:", "Description:" and "Shoulder Area Ratio, a:" each followed by a tab and the value, the
''' title line starting with "Depth", the units line under it, then one row a line with Depth, qc,
''' fs, U2 and N separated by tabs, in the units of the units line.
''' </summary>
Public Class frmImport_Cone

    Private Const GroupID As Integer = 191
    ''' <summary>
    ''' Index in Cone_Data of the units line (the line after the "Depth" title line); 0 when the
    ''' file has no title line, and then nothing can be imported.
    ''' </summary>
    Private Units_Line As Integer = 0
    Private Cone_VarID() As Integer = {184, 185, 186, 187, 188}

    ''' <summary>
    ''' Shows the file and its lines, and fills name, description and area ratio from the file.
    ''' Runs each time the dialog is shown, since the default instance is reused.
    ''' </summary>
    Friend Sub Fill_Form()
        Dim i As Integer
        Dim Lines As New List(Of String)

        Units_Line = 0
        lblFile.Text = "File: " & CStr(Cone_Data(0))
        txtName.Text = cVariables.Get_Base_Variable(151, GroupID, 0, 1)
        txtDescription.Text = cVariables.Get_Base_Variable(152, GroupID, 0, 1)
        txtRatio.Text = cVariables.Get_Validated_Variable(153, GroupID, 0, 1)

        For i = 1 To Cone_Data.Count - 1
            Dim Line As String = CStr(Cone_Data(i))
            Lines.Add(Line)
            ' Import_Cone_Data trimmed each line, so an empty value leaves the label alone.
            If Line.StartsWith("Name:") Then txtName.Text = Line.Substring(5).Trim
            If Line.StartsWith("Description:") Then txtDescription.Text = Line.Substring(12).Trim
            If Line.StartsWith("Shoulder Area Ratio") Then txtRatio.Text = Line.Substring(Line.IndexOf(":") + 1).Trim
            If Units_Line = 0 And Line.Split(ControlChars.Tab)(0) = "Depth" Then Units_Line = i + 1
        Next i
        txtPreview.Lines = Lines.ToArray
        btnOK.Enabled = Units_Line > 0 And Units_Line < Cone_Data.Count

    End Sub

    ''' <summary>
    ''' Stores the rows as one memo string (182, array 1) "k|depth|qc|fs|U2|N|" per row, in base
    ''' units, with the memo count (181) 1 and the row count in 183, replacing the cone data held
    ''' before; name (151), description (152) and area ratio (153) go through the same validation
    ''' as an edit in the Cone form. Returns False, with a message, when the rows cannot be read.
    ''' </summary>
    Friend Function Save_Cone_Data() As Boolean
        Dim i As Integer, j As Integer
        Dim Count As Integer = 0
        Dim Memo As String = ""
        Dim Factor(4) As Double
        Dim Msg As String = ""

        Save_Cone_Data = False
        Try
            Dim Units() As String = CStr(Cone_Data(Units_Line)).Split(ControlChars.Tab)
            For j = 0 To 4
                Factor(j) = 1.0
                If j <= UBound(Units) Then Factor(j) = Get_Conversion(Cone_VarID(j), Units(j).Trim)
            Next j

            For i = Units_Line + 1 To Cone_Data.Count - 1
                Dim Line As String = CStr(Cone_Data(i))
                If Len(Line) > 0 Then
                    Dim Field() As String = Line.Split(ControlChars.Tab)
                    Dim Record As String = CStr(Count + 1) & "|"
                    For j = 0 To 4
                        Record = Record & CStr(CDbl(Field(j)) * Factor(j)) & "|"
                    Next j
                    Memo = Memo & Record
                    Count += 1
                End If
            Next i
            If Count < 1 Then Throw New Exception("The file holds no rows of data.")

            cVariables.Set_Validated_Variable(cVariables.Get_Validated_Variable(151, GroupID), txtName.Text, 151, GroupID, 0, 1, Msg)
            cVariables.Set_Validated_Variable(cVariables.Get_Validated_Variable(152, GroupID), txtDescription.Text, 152, GroupID, 0, 1, Msg)
            cVariables.Set_Validated_Variable(cVariables.Get_Validated_Variable(153, GroupID), txtRatio.Text, 153, GroupID, 0, 1, Msg)

            cUser_Data.Delete_Data_By_VarID(182, "tData_Memo")
            cVariables.Set_Base_Variable(Memo, 182, GroupID, 1, 1)
            cVariables.Set_Base_Variable(1, 181, GroupID, 0, 1)
            cVariables.Set_Base_Variable(Count, 183, GroupID, 0, 1)
            cUniCone.Cone_Data_Exist = False

            ' The tree node and the Cone form carry the name, as after an edit of 151.
            Dim Name As String = cVariables.Get_Base_Variable(151, GroupID, 0, 1)
            frmTreeGrid.Update_Node_Text(GroupID, Name)
            frmCone.Text = Name
            frmCone.Refresh_Form(True)
            Save_Cone_Data = True

        Catch ex As Exception
            Msg = ""
            Msg = Msg & "Error while reading data from " & CStr(Cone_Data(0)) & ".  "
            Msg = Msg & vbNewLine & vbNewLine
            Msg = Msg & ex.Message
            MsgBox(Msg, MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, "Importing SPT, CPT/CPTu Data")
        End Try

    End Function

    ''' <summary>
    ''' Factor from the units named in the file to base units: the SI or Customary US conversion
    ''' of the variable's unit when the text is that system's unit, 1 for the base unit or no unit.
    ''' </summary>
    Private Function Get_Conversion(ByVal VarID As Integer, ByVal Units As String) As Double
        Dim UnitID As Integer = VariableInfo(RevVarID(VarID)).UnitID
        Get_Conversion = 1.0
        If UnitID < 1 Then Exit Function
        With UnitsInfo(UnitID)
            Select Case Units
                Case .SIUnit : Get_Conversion = .SIConversion
                Case .USUnit : Get_Conversion = .USHardConversion
                Case .BaseUnit : Get_Conversion = 1.0
                Case Else : Get_Conversion = .SIConversion
            End Select
        End With
    End Function

    Private Sub frmImport_Cone_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        If Me.Visible Then Fill_Form()
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' The dialog stays open when the rows cannot be read, so the user can cancel.
        If Save_Cone_Data() Then Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

End Class
