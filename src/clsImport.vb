' Imports settlement and pile input data into the program's variable store from two kinds of
' files: XML exports, read node by node with XmlReader, and older comma-delimited text files, read
' field by field with the VB Input and LineInput functions. Unless appending, every reader first
' clears the target data groups. It then creates data sets through
' cData_Action.Add_New_Set_Of_Data and writes each value with cVariables.Set_Base_Variable under a
' variable ID and a group ID. The text readers share class state: unit multipliers from
' Get_Convertion_Factors, the layer-to-function links in tz, qz and qwGroupID filled by the soil
' reader, and Error_Message, which every reader returns. UniPile_4_0_All_Data runs the text
' readers in sequence over one open file, so each reader must consume exactly the fields its
' section holds.
Option Strict Off
Option Explicit On
Public Class clsImport

#Region "Variables ..."

    ''' <summary>
    ''' Unit multipliers applied to raw numbers from the legacy text files. Get_Convertion_Factors
    ''' sets every one of them from the units text in a section header, so each section reader calls
    ''' it before converting values. With non-metric units, a depth of 10 becomes 10 * 0.3048 =
    ''' 3.048.
    ''' </summary>
    Private Cvrt_Density As Double
    Private Cvrt_Gravity As Double
    Private Cvrt_Diam As Double
    Private Cvrt_Depth As Double
    Private Cvrt_XY As Double
    Private Cvrt_Height As Double
    Private Cvrt_Thickness As Double
    Private Cvrt_Margin As Double
    Private Cvrt_Point_Load As Double
    Private Cvrt_Line_Load As Double
    Private Cvrt_Area_Load As Double
    Private Cvrt_Dim As Double
    Private Cvrt_Area As Double
    Private Cvrt_Area_Length As Double
    Private Cvrt_Modulus As Double

    ''' <summary>
    ''' Returned by every reader. Slot 1 holds a fatal import message, slot 2 a partial-import or
    ''' review warning, and slot 3 a notice about revised concepts; an empty slot means nothing to
    ''' report. Because it is a field, it keeps whatever earlier calls on the same instance wrote,
    ''' and readers that call one another share it.
    ''' </summary>
    Private Error_Message() As String = {"", "", "", ""}
    ''' <summary>
    ''' Units text read from the soil section header, kept so that UniPile_4_0_All_Data can choose
    ''' the program's design units after all sections are read.
    ''' </summary>
    Private Design_Units As String = ""
    Private Coordinates(4) As Double
    ''' <summary>
    ''' Filled by UniPile_4_0_Soil_Data from slot 1 upward, one entry per imported layer: the
    ''' layer's t-z and q-z function numbers and the group ID the layer was created with.
    ''' UniPile_4_0_Function_Data reads tz and qz to decide which functions to import, and
    ''' UniPile_4_0_All_Data reads all three arrays to link layers to functions, so the soil reader
    ''' must run first.
    ''' </summary>
    Private tz(20) As Integer
    Private qz(20) As Integer
    Private qwGroupID(20) As Integer

#End Region

#Region "Functions ..."

    ''' <summary>
    ''' Reads an XML export as a fragment and handles it with a small state machine. ElementName
    ''' remembers the last DATA, GROUPS or VARIABLES element, Node remembers the last other element,
    ''' and each text node is routed by both. Text nodes only raise flags, and the blocks after the
    ''' Select act on those flags once per reader step. The file must therefore give GroupID and
    ''' Name before a group's Text, and VarID and ArrayID before each Value.
    ''' </summary>
    Friend Function UniSettle_4_0_XMLU_Data(ByVal FilePath As String, ByVal Append As Boolean) As String()

        'Assmues dencoding is utf-8

        Dim Title As String = ""
        Dim bTitle As Boolean
        Dim Units As String = ""
        ' Defaults to 1.0, so a file without a Version element is treated as older than 4.0 by the
        ' value mapping below.
        Dim FileVersion As Double = 1.0
        Dim ElementName As String = ""
        Dim Node As String = ""
        Dim GroupID As Integer = -1
        Dim Name As String = ""
        Dim Text As String = ""
        Dim Value As String = ""
        Dim VarID As Integer = 0
        Dim ArrayID As Integer = 0
        Dim DataValue As String = ""
        Dim bTitleID As Boolean = False
        Dim bTitleText As Boolean = False
        Dim bVariableValue As Boolean = False

        Try
            Dim settings As New System.Xml.XmlReaderSettings
            ' Fragment conformance lets the file hold several top-level elements instead of a
            ' single root.
            settings.ConformanceLevel = Xml.ConformanceLevel.Fragment
            settings.IgnoreWhitespace = True
            settings.IgnoreComments = True

            Using reader As Xml.XmlReader = Xml.XmlReader.Create(FilePath, settings)

                Do While reader.Read()

                    Select Case reader.NodeType

                        Case Xml.XmlNodeType.Element

                            Select Case reader.Name

                                ' Section elements only switch context, so a Title, GroupID or
                                ' VarID element stays tied to the most recent section seen.
                                Case "DATA", "GROUPS", "VARIABLES"
                                    ElementName = reader.Name

                                Case Else
                                    'Must be a node
                                    Node = reader.Name

                            End Select

                        Case Xml.XmlNodeType.Text
                            DataValue = reader.Value

                            Select Case ElementName

                                Case "DATA"
                                    ' A Title text both records the title and sets bTitleID, which
                                    ' triggers clearing of the matching data groups below on this
                                    ' same reader step.
                                    If Node = "Title" Then Title = DataValue
                                    If Node = "Title" Then bTitleID = True
                                    If Node = "Units" Then Units = DataValue
                                    If Node = "Version" Then FileVersion = Val(DataValue)

                                Case "GROUPS"
                                    ' CInt throws on non-numeric text, and the failure lands in
                                    ' the general Catch.
                                    If Node = "GroupID" Then GroupID = CInt(DataValue)
                                    If Node = "Name" Then Name = DataValue
                                    If Node = "Text" Then Text = DataValue
                                    ' Only the Text node creates the group, so Name must already
                                    ' hold the form name that selects the group type.
                                    If Node = "Text" Then bTitleText = True

                                Case "VARIABLES"
                                    If Node = "VarID" Then VarID = CInt(DataValue)
                                    If Node = "ArrayID" Then ArrayID = CInt(DataValue)
                                    ' Value is only flagged here, because DataValue first passes
                                    ' through Validate_Decimal_Separator below and is stored
                                    ' afterwards.
                                    If Node = "Value" Then bVariableValue = True
                                    ' Every text node inside VARIABLES goes through the separator
                                    ' check using the VarID current at that moment; for a VarID
                                    ' node, that is the value just parsed from it.
                                    DataValue = Validate_Decimal_Separator(DataValue, VarID)

                            End Select

                    End Select

                    ' Title decides which groups are emptied before the import. "Pore Pressure"
                    ' and unknown titles delete nothing, and with Append set nothing is deleted at
                    ' all.
                    If bTitleID Then
                        If Not Append Then
                            Select Case Title
                                Case "All Data"
                                    Call cData_Action.Delete_Data_Group("frmLayer")
                                    Call cData_Action.Delete_Data_Group("frmLoad")
                                    Call cData_Action.Delete_Data_Group("frmExcv")
                                Case "Soil Data"
                                    Call cData_Action.Delete_Data_Group("frmLayer")
                                Case "Pore Pressure"
                                    '...ignore
                                Case "Load Data"
                                    Call cData_Action.Delete_Data_Group("frmLoad")
                                Case "Excavation Data"
                                    Call cData_Action.Delete_Data_Group("frmExcv")
                            End Select
                        End If
                        bTitleID = False
                    End If

                    ' DataValue still holds the Text node's value at this point, so new sets are
                    ' named after the group's Text.
                    If bTitleText Then
                        Select Case Name
                            Case "frmLayer"
                                GroupID = cData_Action.Add_New_Set_Of_Data("Soil Layer", DataValue)
                            Case "frmPore"
                                ' Pore pressure goes to fixed group IDs rather than new sets.
                                ' Group 131 keeps its ID and receives variable 501; any other pore
                                ' group is redirected to 132 with variable 502, so a file with
                                ' more than two pore groups writes all the later ones into 132.
                                If GroupID = 131 Then
                                    Call frmTreeGrid.Update_Node_Text(GroupID, Text)
                                    Call cVariables.Set_Base_Variable(Text, 501, GroupID, 0, 1)
                                Else
                                    GroupID = 132
                                    Call frmTreeGrid.Update_Node_Text(GroupID, Text)
                                    Call cVariables.Set_Base_Variable(Text, 502, GroupID, 0, 1)
                                End If
                            Case "frmLoad"
                                GroupID = cData_Action.Add_New_Set_Of_Data("Load", DataValue)
                            Case "frmExcv"
                                GroupID = cData_Action.Add_New_Set_Of_Data("Excavation", DataValue)
                        End Select
                        ' A negative group ID from Add_New_Set_Of_Data aborts the import through
                        ' this exception. A value of -2 is caught by the filtered Catch below and
                        ' reported as a partial import rather than an unknown error.
                        If GroupID < 0 Then Throw New Exception
                        bTitleText = False
                    End If

                    ' Values are stored in whichever group GroupID last named, so a Value that
                    ' appears before any group is written with GroupID still at -1.
                    If bVariableValue Then
                        '...ver 4.0
                        If FileVersion < 4.0 Then
                            ' Files below version 4.0 stored some choices as text, so these are
                            ' mapped to the numbers the current variables expect; for example,
                            ' "Final" becomes "1200". Version is parsed with Val, so an unparsable
                            ' Version reads as 0 and these mappings apply.
                            If DataValue = "Initial" Then DataValue = "0"
                            If DataValue = "Final" Then DataValue = "1200"
                            If DataValue = "0.0 - Peat, clay, and silt" Then DataValue = "0"
                            If DataValue = "0.5 - Intermediate soils" Then DataValue = "0.5"
                            If DataValue = "1.0 - Elastic response soils" Then DataValue = "1"
                        End If
                        Call cVariables.Set_Base_Variable(DataValue, VarID, GroupID, ArrayID, 1)
                        bVariableValue = False
                    End If

                    ' DoEvents runs pending UI messages on every node, which keeps the window
                    ' responsive during a long import; as a result, UI handlers can run partway
                    ' through the import.
                    Application.DoEvents()

                Loop

            End Using

            ' Units are applied only when replacing data. Empty text leaves the current setting,
            ' "Customary US" selects that system, and any other text selects SI.
            If Not Append Then
                If Units = "" Then
                    'assume it is the same as the program
                ElseIf Units = "Customary US" Then
                    Call cToolbar.Set_Design_Units("Customary US")
                Else
                    Call cToolbar.Set_Design_Units("SI")
                End If
            End If

            ' Refreshes the layer information array so that it reflects the layers just imported.
            Call frmTreeGrid.Update_LayerInfo_Array()

        Catch ex As Exception When GroupID = -2
            ' The filter is tested when the exception is thrown, so it matches only when GroupID
            ' holds -2 at that moment, which is the case after the throw that follows
            ' Add_New_Set_Of_Data. Other failures fall through to the general Catch, which logs
            ' the exception message.
            Error_Message(1) = "Not all soil layers were imported."
        Catch ex As Exception
            cAdmin.AppLog.Add("...Error in UniSettle_4_0_XMLU_Data()...")
            cAdmin.AppLog.Add("...Exception: " & ex.Message)
            Error_Message(1) = "Unknown error while attempting to import data.  "
            Error_Message(1) += "File format might be invalid or data might be corrupted."
            Error_Message(1) += Environment.NewLine & Environment.NewLine
            Error_Message(1) += "You might be required to reset your data before continuing."
        End Try

        UniSettle_4_0_XMLU_Data = Error_Message

    End Function

    ''' <summary>
    ''' Uses the same XML state machine as UniSettle_4_0_XMLU_Data, extended for pile, pile group
    ''' and t-z function groups, and without the pre-4.0 value mapping. Version is parsed with CDbl,
    ''' so a non-numeric Version throws and is reported as an unknown error. After storing each
    ''' variable, the method updates the tree for the variables that drive a node's text or state.
    ''' </summary>
    Friend Function UniPile_5_0_XMLU_Data(ByVal FilePath As String, ByVal Append As Boolean) As String()

        'Assmues dencoding is utf-8

        Dim Title As String = ""
        Dim bTitle As Boolean
        Dim Units As String = ""
        Dim FileVersion As Double = 1.0
        Dim ElementName As String = ""
        Dim Node As String = ""
        Dim GroupID As Integer = -1
        Dim Name As String = ""
        Dim Text As String = ""
        Dim Value As String = ""
        Dim VarID As Integer = 0
        Dim ArrayID As Integer = 0
        Dim DataValue As String = ""
        Dim bTitleID As Boolean = False
        Dim bTitleText As Boolean = False
        Dim bVariableValue As Boolean = False

        Try
            Dim settings As New System.Xml.XmlReaderSettings
            settings.ConformanceLevel = Xml.ConformanceLevel.Fragment
            settings.IgnoreWhitespace = True
            settings.IgnoreComments = True

            Using reader As Xml.XmlReader = Xml.XmlReader.Create(FilePath, settings)

                Do While reader.Read()

                    Select Case reader.NodeType

                        Case Xml.XmlNodeType.Element

                            Select Case reader.Name

                                Case "DATA", "GROUPS", "VARIABLES"
                                    ElementName = reader.Name

                                Case Else
                                    'Must be a node
                                    Node = reader.Name

                            End Select

                        Case Xml.XmlNodeType.Text
                            DataValue = reader.Value

                            Select Case ElementName

                                Case "DATA"
                                    If Node = "Title" Then Title = DataValue
                                    If Node = "Title" Then bTitleID = True
                                    If Node = "Units" Then Units = DataValue
                                    If Node = "Version" Then FileVersion = CDbl(DataValue)

                                Case "GROUPS"
                                    If Node = "GroupID" Then GroupID = CInt(DataValue)
                                    If Node = "Name" Then Name = DataValue
                                    If Node = "Text" Then Text = DataValue
                                    If Node = "Text" Then bTitleText = True

                                Case "VARIABLES"
                                    If Node = "VarID" Then VarID = CInt(DataValue)
                                    If Node = "ArrayID" Then ArrayID = CInt(DataValue)
                                    If Node = "Value" Then bVariableValue = True
                                    DataValue = Validate_Decimal_Separator(DataValue, VarID)

                            End Select

                    End Select

                    ' "All Data" clears every group this format can hold, while "Load and
                    ' Excavation Data" and "Pile Data" each clear a pair of groups.
                    If bTitleID Then
                        If Not Append Then
                            Select Case Title
                                Case "All Data"
                                    Call cData_Action.Delete_Data_Group("frmLayer")
                                    Call cData_Action.Delete_Data_Group("frmPore")
                                    Call cData_Action.Delete_Data_Group("frmLoad")
                                    Call cData_Action.Delete_Data_Group("frmExcv")
                                    Call cData_Action.Delete_Data_Group("frmPile")
                                    Call cData_Action.Delete_Data_Group("frmPile_Group")
                                    Call cData_Action.Delete_Data_Group("frmFunction")
                                Case "Soil Data"
                                    Call cData_Action.Delete_Data_Group("frmLayer")
                                Case "Pore Pressure"
                                    Call cData_Action.Delete_Data_Group("frmPore")
                                Case "Load and Excavation Data"
                                    Call cData_Action.Delete_Data_Group("frmLoad")
                                    Call cData_Action.Delete_Data_Group("frmExcv")
                                Case "Pile Data"
                                    Call cData_Action.Delete_Data_Group("frmPile")
                                    Call cData_Action.Delete_Data_Group("frmPile_Group")
                                Case "t-z/q-z Functions"
                                    Call cData_Action.Delete_Data_Group("frmFunction")
                            End Select
                        End If
                        bTitleID = False
                    End If

                    If bTitleText Then
                        Select Case Name
                            Case "frmLayer"
                                GroupID = cData_Action.Add_New_Set_Of_Data("Soil Layer", DataValue)
                            Case "frmPore"
                                ' Group 131 is reused and its node renamed. Any other pore group
                                ' becomes a new "Pore Pressure" set, unlike the UniSettle reader,
                                ' which forces such groups into 132.
                                If GroupID = 131 Then
                                    Call frmTreeGrid.Update_Node_Text(GroupID, Text)
                                Else
                                    GroupID = cData_Action.Add_New_Set_Of_Data("Pore Pressure", DataValue)
                                End If
                            Case "frmLoad"
                                GroupID = cData_Action.Add_New_Set_Of_Data("Load", DataValue)
                            Case "frmExcv"
                                GroupID = cData_Action.Add_New_Set_Of_Data("Excavation", DataValue)
                            Case "frmPile"
                                GroupID = cData_Action.Add_New_Set_Of_Data("Pile", DataValue)
                            Case "frmPile_Group"
                                GroupID = cData_Action.Add_New_Set_Of_Data("Pile_Group", DataValue)
                            Case "frmFunction"
                                GroupID = cData_Action.Add_New_Set_Of_Data("TZ_Function", DataValue)
                        End Select
                        If GroupID < 0 Then Throw New Exception
                        bTitleText = False
                    End If

                    If bVariableValue Then

                        Call cVariables.Set_Base_Variable(DataValue, VarID, GroupID, ArrayID, 1)
                        bVariableValue = False

                        '...5.0 edits for change in variable numbers from unisettle.
                        Select Case VarID
                            ' Variable 151 sets the group's node text, and variable 605 enables or
                            ' disables its node, in both cases using the value just stored.
                            Case 151
                                Call frmTreeGrid.Update_Node_Text(GroupID, DataValue)
                            Case 605
                                Call frmTreeGrid.Enable_Disable_Node(GroupID, DataValue)

                        End Select

                    End If

                    Application.DoEvents()

                Loop

            End Using

            If Not Append Then
                If Units = "" Then
                    'assume it is the same as the program
                ElseIf Units = "Customary US" Then
                    Call cToolbar.Set_Design_Units("Customary US")
                Else
                    Call cToolbar.Set_Design_Units("SI")
                End If
            End If

        Catch ex As Exception When GroupID = -2
            ' Same filtered Catch as in UniSettle_4_0_XMLU_Data: a GroupID of -2 at throw time
            ' produces the partial-import message instead of the logged unknown error.
            Error_Message(1) = "Not all data were imported."
        Catch ex As Exception
            cAdmin.AppLog.Add("...Error in UniPile_5_0_XMLU_Data()...")
            cAdmin.AppLog.Add("...Exception: " & ex.Message)
            Error_Message(1) = "Unknown error while attempting to import data.  "
            Error_Message(1) += "File format might be invalid or data might be corrupted."
            Error_Message(1) += Environment.NewLine & Environment.NewLine
            Error_Message(1) += "You might be required to reset your data before continuing."
        End Try

        UniPile_5_0_XMLU_Data = Error_Message

    End Function

    ''' <summary>
    ''' Reads the pile section of a legacy text file in strict field order and creates one "Pile 1"
    ''' set and one "Group: Pile 1" set. With fn below 1, it opens FilePath on file number 3
    ''' (closing whatever was open there) and closes it at the end. Otherwise it reads from the
    ''' caller's open file at its current position and leaves that file open. Values are converted
    ''' with the multipliers set from the section's units line.
    ''' </summary>
    Friend Function UniPile_4_0_Pile_Data(ByVal FilePath As String, ByVal fn As Integer, ByVal Append As Boolean) As String()

        'If you open a file stream and then pass the pointer here, make sure set "fn" to the file's pointer.
        'Otherwise, set "fn" to 0 and this fucntion will just use the hard coded pointer of 3.
        'Just remember that it must close all of the files it opens within here.
        'If you pass a stream, DO NOT close it up/this does not close the stream.

        Dim s(1) As String
        Dim Pilefilepntr As Integer = 0
        Dim DataItem(1) As Object
        Dim Node As String = ""
        Dim CloseFile As Boolean = False

        'If fn has not been set, make it 3.
        If fn < 1 Then CloseFile = True
        If CloseFile Then fn = 3

        Try
            If CloseFile Then
                FileClose(fn)
                FileOpen(fn, FilePath, OpenMode.Input)
            End If
            ' Unless appending, the pile section clears both pile and pile group data.
            If Not Append Then Call cData_Action.Delete_Data_Group("frmPile")
            If Not Append Then Call cData_Action.Delete_Data_Group("frmPile_Group")
            Dim Pile_Name As String
            Pile_Name = "Pile 1"
            ' The new set's ID is kept in Pilefilepntr, and every pile variable is written to it
            ' until the pile group set replaces it further down.
            Pilefilepntr = cData_Action.Add_New_Set_Of_Data("Pile", Pile_Name)
            Call cVariables.Set_Base_Variable(Pile_Name, 801, Pilefilepntr, 0, 1)
            ' Each Input into DataItem(0) reads and discards one comma-delimited field, while
            ' LineInput discards a whole line. The number and kind of reads must match the file
            ' layout, or every later field shifts.
            Input(fn, DataItem(0))   '0-title - Pile Data
            Input(fn, DataItem(0))   'blank
            DataItem(0) = LineInput(fn)
            Input(fn, DataItem(0))
            Input(fn, Node)      'units
            ' Must run before any of the conversions below, because the Cvrt_ fields otherwise
            ' still hold whatever units the previous section set.
            Call Get_Convertion_Factors(Node)
            DataItem(0) = LineInput(fn)  'pile name
            Call cVariables.Set_Base_Variable(DataItem(0), 802, Pilefilepntr, 0, 1)

            Dim Pile_Shape As Integer
            Input(fn, Pile_Shape)   '0 = User defined, 1 = Round, 2 = Square, 3 = Hexagonal, 4 = Octagonal
            Dim Add_Pile_Shape As String()
            Add_Pile_Shape = {"User defined", "Round", "Square", "Hexagonal", "Octagonal"}
            ' The integer from the file indexes this list, so a value outside 0 to 4 throws and is
            ' reported as an unknown error. The segment type below works the same way with 0 or 1.
            Call cVariables.Set_Base_Variable(Add_Pile_Shape(Pile_Shape), 813, Pilefilepntr, 0, 1)

            Dim Pile_Segment_Type As Integer
            Input(fn, Pile_Segment_Type)   '0 = uniform, 1 = user defined
            Dim Add_Uniform_User_Defined As String()
            Add_Uniform_User_Defined = {"Uniform", "User defined"}
            Call cVariables.Set_Base_Variable(Add_Uniform_User_Defined(Pile_Segment_Type), 814, Pilefilepntr, 0, 1)

            Input(fn, DataItem(0))
            Input(fn, DataItem(0))   'down drag force
            Dim Pile_Load As Double
            ' Stored in converted form and reused below to compute the group load.
            Pile_Load = CDbl(DataItem(0)) * Cvrt_Point_Load
            Call cVariables.Set_Base_Variable(Pile_Load, 807, Pilefilepntr, 0, 1)

            Input(fn, DataItem(0))   'net tip capacity
            Dim Tip_Capacity As Double
            Tip_Capacity = CDbl(DataItem(0)) * Cvrt_Point_Load
            Call cVariables.Set_Base_Variable(Tip_Capacity, 808, Pilefilepntr, 0, 1)
            Input(fn, DataItem(0))
            Input(fn, DataItem(0))
            Dim Add_Total_Number_Of_Piles As Integer
            ' CInt rounds fractional text and throws on non-numeric text.
            Add_Total_Number_Of_Piles = CInt(DataItem(0))
            Input(fn, DataItem(0))
            Dim Spacing_Along_Length As Double
            Spacing_Along_Length = CDbl(DataItem(0)) * Cvrt_XY
            Input(fn, DataItem(0))
            Dim Spacing_Perpendicular As Double
            Spacing_Perpendicular = CDbl(DataItem(0)) * Cvrt_XY
            Input(fn, DataItem(0))
            Input(fn, DataItem(0))
            'pile segments
            Dim Length(11) As Double
            Dim Dia(11) As Double
            Dim Ep(11) As Double
            Dim Ap(11) As Double
            Dim Aps(11) As Double
            Dim Mod_Near(11) As Double
            ' All twelve segment rows (0 to 11) are always read, whichever segment type is used,
            ' so the file position is correct for the next block.
            For n = 0 To 11
                Input(fn, Length(n))      'element length
                Input(fn, Dia(n))      'element diameter
                Input(fn, Ep(n))     'element perimeter
                Input(fn, Ap(n))     'element area point
                Input(fn, Aps(n))     'element area shaft
                Input(fn, Mod_Near(n))     'element modulus
                Length(n) = Length(n) * Cvrt_Depth
                Dia(n) = Dia(n) * Cvrt_Diam
                Ep(n) = Ep(n) * Cvrt_Area_Length
                Ap(n) = Ap(n) * Cvrt_Area
                Aps(n) = Aps(n) * Cvrt_Area
                Mod_Near(n) = Mod_Near(n) * Cvrt_Modulus
            Next n
            ' Uniform piles store only row 0 together with a segment count of 1.
            If Pile_Segment_Type = 0 Then
                Call cVariables.Set_Base_Variable(Length(0), 815, Pilefilepntr, 0, 1)
                Call cVariables.Set_Base_Variable(Dia(0), 816, Pilefilepntr, 0, 1)
                Call cVariables.Set_Base_Variable(Ep(0), 817, Pilefilepntr, 0, 1)
                Call cVariables.Set_Base_Variable(Ap(0), 818, Pilefilepntr, 0, 1)
                Call cVariables.Set_Base_Variable(Aps(0), 819, Pilefilepntr, 0, 1)
                Call cVariables.Set_Base_Variable(Mod_Near(0), 820, Pilefilepntr, 0, 1)
                Call cVariables.Set_Base_Variable(1, 824, Pilefilepntr, 0, 1)
            Else
                ' User-defined piles store rows 1 to 11 under array index n, and the count is cut
                ' at the first row whose length is less than the row before it. For example,
                ' lengths 5, 10, 15, 0 in rows 1 to 4 store rows 1 to 4 and then set Count to 3.
                ' Each row is written before its check, so the shorter row is still stored but
                ' lies past the count. Lengths that never drop keep Count at 11.
                Dim Count As Integer = 11
                For n = 1 To 11
                    Call cVariables.Set_Base_Variable(Length(n), 825, Pilefilepntr, n, 1)
                    Call cVariables.Set_Base_Variable(Dia(n), 826, Pilefilepntr, n, 1)
                    Call cVariables.Set_Base_Variable(Ep(n), 827, Pilefilepntr, n, 1)
                    Call cVariables.Set_Base_Variable(Ap(n), 828, Pilefilepntr, n, 1)
                    Call cVariables.Set_Base_Variable(Aps(n), 829, Pilefilepntr, n, 1)
                    Call cVariables.Set_Base_Variable(Mod_Near(n), 830, Pilefilepntr, n, 1)
                    If n > 1 Then
                        If Length(n) < Length(n - 1) Then
                            Count = n - 1
                            Exit For
                        End If
                    End If
                Next n
                Call cVariables.Set_Base_Variable(Count, 824, Pilefilepntr, 0, 1)
            End If

            'end of pile segments

            Input(fn, DataItem(0))
            Input(fn, DataItem(0))
            'pile groups
            Dim Spacing_Along_Length_Flag As Integer
            Input(fn, Spacing_Along_Length_Flag)
            Dim Add_Number_Of_Piles_Spacing_Along_Length As String()
            Add_Number_Of_Piles_Spacing_Along_Length = {"No", "Yes"}
            ' A flag of 0 or 1 selects "No" or "Yes"; any other value throws.
            Call cVariables.Set_Base_Variable(Add_Number_Of_Piles_Spacing_Along_Length(Spacing_Along_Length_Flag), 821, Pilefilepntr, 0, 1)

            Dim Center_To_Center As Double
            Input(fn, Center_To_Center)
            ' Group-level options go to fixed group 110 instead of the pile set. The
            ' center-to-center value is stored without conversion, and variables 844 and 846
            ' receive the fixed values 100 and 0.
            Call cVariables.Set_Base_Variable(Center_To_Center, 843, 110, 0, 1)

            Call cVariables.Set_Base_Variable(100, 844, 110, 0, 1)
            Call cVariables.Set_Base_Variable(0, 846, 110, 0, 1)

            Dim Ground_Surface As Integer
            Input(fn, Ground_Surface)   'ground surface
            Dim Add_Ground_Surface As String()
            Add_Ground_Surface = {"Disregard", "Include"}
            Call cVariables.Set_Base_Variable(Add_Ground_Surface(Ground_Surface), 841, 110, 0, 1)

            Input(fn, DataItem(0))
            Input(fn, DataItem(0))
            Dim Pile_ADZ As Double
            Pile_ADZ = CDbl(DataItem(0)) * Cvrt_Diam
            ' Converted with the diameter multiplier rather than the depth multiplier.
            Call cVariables.Set_Base_Variable(Pile_ADZ, 162, 110, 0, 1)

            Input(fn, DataItem(0))
            Input(fn, DataItem(0))
            Input(fn, DataItem(0))
            Dim Pile_Depth As Double
            Pile_Depth = CDbl(DataItem(0)) * Cvrt_Depth
            Dim Group_Name As String
            Group_Name = "Group: " & Pile_Name
            ' Pilefilepntr now names the new pile group set, and every value below belongs to that
            ' set.
            Pilefilepntr = cData_Action.Add_New_Set_Of_Data("Pile_Group", Group_Name)
            Call cVariables.Set_Base_Variable(Group_Name, 876, Pilefilepntr, 0, 1)
            Dim Group_Load As Double
            ' The group load is the per-pile load times the number of piles; for example, 100 * 4
            ' piles = 400 in converted units.
            Group_Load = Pile_Load * Add_Total_Number_Of_Piles
            Call cVariables.Set_Base_Variable(Group_Load, 880, Pilefilepntr, 0, 1)

            ' The two spacings read earlier become the group's center spacings along and
            ' perpendicular to the length.
            Dim center_spacing_along_length As Double
            center_spacing_along_length = Spacing_Along_Length
            Call cVariables.Set_Base_Variable(center_spacing_along_length, 627, Pilefilepntr, 0, 1)
            Dim Center_Spacing As Double = Spacing_Perpendicular
            Call cVariables.Set_Base_Variable(Center_Spacing, 624, Pilefilepntr, 0, 1)

            Call cVariables.Set_Base_Variable("Neutral plane", 883, Pilefilepntr, 0, 1)
            Call cVariables.Set_Base_Variable(Pile_Depth, 881, Pilefilepntr, 0, 1)

        Catch ex As Exception
            cAdmin.AppLog.Add("...Error in UniPile_4_0_Pile_Data()...")
            cAdmin.AppLog.Add("...Exception: " & ex.Message)
            Error_Message(1) = "Unknown error while attempting to import data.  "
            Error_Message(1) += "File format might be invalid or data might be corrupted."
            Error_Message(1) += Environment.NewLine & Environment.NewLine
            Error_Message(1) += "You might be required to reset your data before continuing."
        End Try

        ' The file is closed only when this call opened it, so a caller-supplied file stays open
        ' even after an error.
        If CloseFile Then FileClose(fn)

        UniPile_4_0_Pile_Data = Error_Message

    End Function

    ''' <summary>
    ''' Reads up to 40 t-z/q-z function records from the legacy text file and creates a
    ''' "TZ_Function" set named "f (n)" for each record kept, where n is the record's position.
    ''' UniPile_4_0_All_Data relies on that name to link layers to functions. Opening and closing
    ''' follow the same fn rule as the other text readers.
    ''' </summary>
    Friend Function UniPile_4_0_Function_Data(ByVal FilePath As String, ByVal fn As Integer, ByVal Append As Boolean) As String()
        'If you open a file stream and then pass the pointer here, make sure set "fn" to the file's pointer.
        'Otherwise, set "fn" to 0 and this fucntion will just use the hard coded pointer of 3.
        'Just remember that it must close all of the files it opens within here.
        'If you pass a stream, DO NOT close it up/this does not close the stream.

        Dim s(1) As String
        Dim Tz_Filefilepntr As Integer = 0
        Dim DataItem(30) As Object
        Dim DataString As String = ""
        Dim UseData As Boolean = False
        Dim CloseFile As Boolean = False
        Dim MsgDisplay As Boolean = False

        'If fn has not been set, make it 3.
        If fn < 1 Then CloseFile = True
        If CloseFile Then fn = 3

        Try
            '============================T-Z Function Data===========================
            If CloseFile Then
                FileClose(fn)
                FileOpen(fn, FilePath, OpenMode.Input)
            End If
            If Not Append Then Call cData_Action.Delete_Data_Group("frmFunction")
            Input(fn, DataItem(0))   '0-'t-z nad q-z functions' text line
            Input(fn, DataItem(0))   'blank line
            DataItem(0) = LineInput(fn) 'title from app for function
            Input(fn, DataItem(0))   'blank line
            Input(fn, DataString)     'units
            Call Get_Convertion_Factors(DataString)  'Must get converstion factors for dimention.
            Input(fn, DataItem(0))   '6 - initial data line in this section
            Dim DataTemp(40) As String
            Dim DataItem_Loc As Integer = 1
            Dim MultipleFunctions As Boolean
            Dim Function_Name As String
            ' Each record is a title line, a type field and 28 value fields. Reading continues
            ' through all 40 records whether or not each one is kept, unless a set cannot be
            ' created.
            Do While DataItem_Loc <= 40
                DataItem(29) = LineInput(fn) 'title from app for function
                Input(fn, DataItem(30)) '1 - for user defined
                Dim j As Integer
                For j = 1 To 28
                    Input(fn, DataItem(j)) '1 - top depth; top alpha/q/fs/f; top t/p; top q/beta; top cap; top mob/uld; bot depth; bot alpha/q/fs/f; bot t/p; bot beta/q; bot cap; bot mob/uld
                Next
                ' The title, type and 28 values are joined into one string per record so that
                ' records can be compared for identical content.
                DataTemp(DataItem_Loc) = CStr(DataItem(29))
                DataTemp(DataItem_Loc) &= CStr(DataItem(30))
                For k = 1 To 28
                    DataTemp(DataItem_Loc) &= CStr(DataItem(k))
                Next

                MultipleFunctions = True
                ' When read standalone, a record identical to an earlier one is skipped. When read
                ' from a caller's stream, only records whose position appears in tz or qz (filled
                ' by the soil reader) are kept. For example, if the only layer has tz = 2 and qz =
                ' 5, records 2 and 5 are kept.
                If CloseFile Then
                    'Check for second occurance
                    For k = 1 To DataItem_Loc - 1
                        If DataTemp(DataItem_Loc) = DataTemp(k) Then
                            MultipleFunctions = False
                            Exit For
                        End If
                    Next
                Else
                    'From file stream. Need to see if the function is in use.
                    MultipleFunctions = False
                    For i = 1 To 20
                        If tz(i) = DataItem_Loc Then MultipleFunctions = True
                        If qz(i) = DataItem_Loc Then MultipleFunctions = True
                    Next
                End If

                If MultipleFunctions Then
                    Function_Name = "f (" & DataItem_Loc.ToString & ")"
                    Tz_Filefilepntr = cData_Action.Add_New_Set_Of_Data("TZ_Function", Function_Name)
                    ' A result of -2 from Add_New_Set_Of_Data raises the partial-import warning,
                    ' and any negative result stops reading further records.
                    If Tz_Filefilepntr = -2 Then MsgDisplay = True
                    If Tz_Filefilepntr < 0 Then Exit Do
                    Call cVariables.Set_Base_Variable(Function_Name, 851, Tz_Filefilepntr, 0, 1)
                    Call cVariables.Set_Base_Variable(DataItem(29), 852, Tz_Filefilepntr, 0, 1)
                    Dim Function_Type As Integer
                    Function_Type = CInt(DataItem(30))
                    Dim Add_User_Defined_Ratio_Ult_Stress_Strain As String()
                    Add_User_Defined_Ratio_Ult_Stress_Strain = {"User defined", "Ratio"}
                    Call cVariables.Set_Base_Variable(Add_User_Defined_Ratio_Ult_Stress_Strain(Function_Type), 853, Tz_Filefilepntr, 0, 1)
                    ' Type 0 stores seven points: fields 1 to 7 unconverted under 866 and fields 8
                    ' to 14 times Cvrt_Diam under 867, each at array index 1 to 7, with 7 stored
                    ' as the point count. Type 1 stores field 15 unconverted under 856 and field
                    ' 22 times Cvrt_Diam under 855. A type other than 0 or 1 throws at the name
                    ' lookup above.
                    Select Case Function_Type
                        Case 0 'user defined
                            Dim index As Integer
                            Dim uld As Integer 'users defined shear data
                            For index = 1 To 7
                                Dim t_dis As Double
                                t_dis = CDbl(DataItem(index))
                                Call cVariables.Set_Base_Variable(t_dis, 866, Tz_Filefilepntr, index, 1)
                                Dim shear_dis As Double
                                shear_dis = CDbl(DataItem(index + 7)) * Cvrt_Diam
                                Call cVariables.Set_Base_Variable(shear_dis, 867, Tz_Filefilepntr, index, 1)
                            Next index
                            uld = 7
                            Call cVariables.Set_Base_Variable(uld, 865, Tz_Filefilepntr, 0, 1)

                        Case 1 'ratio
                            Dim t_ult As Double
                            t_ult = CDbl(DataItem(15))
                            Call cVariables.Set_Base_Variable(t_ult, 856, Tz_Filefilepntr, 0, 1)
                            Dim depth_mobilized As Double
                            depth_mobilized = CDbl(DataItem(22)) * Cvrt_Diam
                            Call cVariables.Set_Base_Variable(depth_mobilized, 855, Tz_Filefilepntr, 0, 1)
                    End Select
                End If
                DataItem_Loc += 1
            Loop
        Catch ex As Exception
            cAdmin.AppLog.Add("...Error in UniPile_4_0_Function_Data()...")
            cAdmin.AppLog.Add("...Exception: " & ex.Message)
            Error_Message(1) = "Unknown error while attempting to import data.  "
            Error_Message(1) += "File format might be invalid or data might be corrupted."
            Error_Message(1) += Environment.NewLine & Environment.NewLine
            Error_Message(1) += "You might be required to reset your data before continuing."
        End Try

        ' Set after the Try, so the warning is reported even if reading ended in an error.
        If MsgDisplay Then Error_Message(2) = "Not all t-z and q-z functions were imported."

        If CloseFile Then FileClose(fn)

        UniPile_4_0_Function_Data = Error_Message

    End Function

    ''' <summary>
    ''' Reads the soil section of a legacy text file in order: header values, up to 20 layers, then
    ''' the initial and final pore pressure. It then hands the same open file to
    ''' UniPile_4_0_Load_Data, whose result becomes this method's return value. Along the way it
    ''' fills tz, qz and qwGroupID, which the function reader and UniPile_4_0_All_Data use
    ''' afterwards. Opening and closing follow the fn rule of the other text readers.
    ''' </summary>
    Friend Function UniPile_4_0_Soil_Data(ByVal FilePath As String, ByVal fn As Integer, ByVal Append As Boolean) As String()

        'If you open a file stream and then pass the pointer here, make sure set "fn" to the file's pointer.
        'Otherwise, set "fn" to 0 and this fucntion will just use the hard coded pointer of 3.
        'Just remember that it must close all of the files it opens within here.
        'If you pass a stream, DO NOT close it up/this does not close the stream.

        Dim Initial_Condition As Double
        Dim Final_Condition As Double
        Dim Layerfilepntr As Integer = 0
        ' Sized so that the variable IDs 126, 127, 507 and 518 can double as slot indexes.
        Dim DataItem(518) As Object
        Dim LayerTitle As Integer = 0
        Dim MultipleItemsExist As Boolean = False
        Dim SoilFileVersion As String = "Janbu j and modulus number"
        Dim MsgFlag As Boolean = False
        Dim CloseFile As Boolean = False
        Dim MsgDisplay As Boolean = False
        Dim s(1) As String

        'If fn has not been set, make it 3.
        If fn < 1 Then CloseFile = True
        If CloseFile Then fn = 3

        Try
            '============================Soil Data===========================
            If CloseFile Then
                FileClose(fn)
                FileOpen(fn, FilePath, OpenMode.Input)
            End If
            If Not Append Then Call cData_Action.Delete_Data_Group("frmLayer")
            If Not Append Then Call cData_Action.Delete_Data_Group("frmPore")
            Input(fn, DataItem(0))            'read the line '2-Soil Data'
            Input(fn, DataItem(0))
            Input(fn, DataItem(0))            'read the line for the soil data file
            Input(fn, DataItem(0))            'read the blank line
            Dim u As String = ""
            Input(fn, u)                      'read the units used between metric and imperial
            Call Get_Convertion_Factors(u)    'Must get converstion factors for density and gravity.
            ' Kept for UniPile_4_0_All_Data, which chooses the design units from it.
            Design_Units = u
            Input(fn, DataItem(0))
            Input(fn, DataItem(0))
            Dim ueber As Integer
            ueber = 126
            Input(fn, DataItem(ueber))        'read the average density of the soil layer
            DataItem(ueber) = CDbl(DataItem(ueber)) * Cvrt_Density
            ' Density and gravity are program-wide values, so they go to group 110.
            Call cVariables.Set_Base_Variable(DataItem(ueber), ueber, 110, 0, 1)
            ueber = 127
            Input(fn, DataItem(ueber))        'read the acceleration due to gravity
            DataItem(ueber) = CDbl(DataItem(ueber)) * Cvrt_Gravity
            Call cVariables.Set_Base_Variable(DataItem(ueber), ueber, 110, 0, 1)

            ' Read raw here and converted with Cvrt_Depth when the pore pressure groups are built
            ' below.
            Input(fn, Initial_Condition)      'read the ground water table for "initial condition"
            Input(fn, Final_Condition)        'read the ground water table for  "the final condition"

            Input(fn, DataItem(0))            'read the line for "TOTAL NUMBER OF LAYERS"
            Dim total_layers As Integer = 0
            Dim i As Integer
            ' All 20 layer records are read, each as a title line plus 23 fields, so the file
            ' position always ends right after the layer block regardless of how many layers are
            ' kept.
            For i = 1 To 20
                System.Windows.Forms.Application.DoEvents()
                Dim array(24) As Object
                Dim [Continue] As Boolean = False
                array(1) = LineInput(fn)      'read the layer number
                For n = 2 To 24
                    Input(fn, array(n))
                Next n
                Dim text As String
                text = Trim(array(1))              'Title
                ' A layer is kept if it has a title, a positive thickness or a positive unit
                ' weight; the first layer is always kept. A blank title is stored as
                ' "Unspecified".
                If Len(text) > 0 Then [Continue] = True
                If Len(text) < 1 Then text = "Unspecified"
                Dim Ttemp As Double
                ' Option Strict Off lets the Object field convert implicitly, so non-numeric text
                ' throws and ends the import as an unknown error.
                Ttemp = array(2)            'Layer thickness
                If Ttemp > 0.0# Then [Continue] = True
                Dim Utemp As Double
                Utemp = array(4)            'Layer unit wt (density)
                If Utemp > 0.0# Then [Continue] = True
                If i = 1 Then [Continue] = True

                If [Continue] Then
                    ' Once Add_New_Set_Of_Data has returned a negative ID, no further sets are
                    ' created for later layers, although their records are still read. Only
                    ' positive IDs receive variables.
                    If Layerfilepntr >= 0 Then
                        Layerfilepntr = cData_Action.Add_New_Set_Of_Data("Soil Layer", text)
                    End If
                    ' A result of -2 means the layer could not be added, and the warning is
                    ' reported after the Try.
                    If Layerfilepntr = -2 Then MsgDisplay = True
                    If Layerfilepntr > 0 Then
                        '...ver 4.0
                        Call cVariables.Set_Base_Variable(text, 201, Layerfilepntr, 0, 1)
                        Ttemp *= Cvrt_Thickness
                        Call cVariables.Set_Base_Variable(Ttemp, 203, Layerfilepntr, 0, 1)
                        Utemp *= Cvrt_Density
                        Call cVariables.Set_Base_Variable(Utemp, 207, Layerfilepntr, 0, 1)
                        ' The single unit weight from the file is stored under both 207 and 208.
                        Call cVariables.Set_Base_Variable(Utemp, 208, Layerfilepntr, 0, 1)
                        '5.0
                        Call cVariables.Set_Base_Variable(SoilFileVersion, 701, Layerfilepntr, 0, 1)
                        Dim dTemp As Double
                        dTemp = CDbl(array(5))
                        Dim dText As String
                        dText = dTemp.ToString
                        Call cVariables.Set_Base_Variable(dText, 702, Layerfilepntr, 0, 1)

                        'Note. In the logic flow of ver. 5.0, the program will check if there 
                        'is a value in the data field before it is allowed to spring to 
                        'life in the solution
                        Call cVariables.Set_Base_Variable(array(6), 711, Layerfilepntr, 0, 1)
                        Call cVariables.Set_Base_Variable(array(7), 712, Layerfilepntr, 0, 1)
                        ' Bottom fields 8 and 9 are raised to at least top fields 6 and 7. For
                        ' example, a field 6 of 50 and a field 8 of 30 stores 50 under 713.
                        If CDbl(array(8)) < CDbl(array(6)) Then array(8) = array(6)
                        If CDbl(array(9)) < CDbl(array(7)) Then array(9) = array(7)

                        Call cVariables.Set_Base_Variable(array(8), 713, Layerfilepntr, 0, 1)
                        Call cVariables.Set_Base_Variable(array(9), 714, Layerfilepntr, 0, 1)
                        Dim Dump_Empty As Double
                        Dump_Empty = CDbl(array(10))
                        Dump_Empty *= Cvrt_Margin
                        Call cVariables.Set_Base_Variable(Dump_Empty, 707, Layerfilepntr, 0, 1)
                        Dim Dump_Filled As Double
                        Dump_Filled = CDbl(array(11))
                        Dump_Filled *= Cvrt_Margin
                        Call cVariables.Set_Base_Variable(Dump_Filled, 708, Layerfilepntr, 0, 1)
                        Call cVariables.Set_Base_Variable(array(12), 705, Layerfilepntr, 0, 1)
                        Call cVariables.Set_Base_Variable(array(13), 706, Layerfilepntr, 0, 1)
                        Dim Temp As String
                        Temp = "Use overconsolidation ratio, OCR"
                        ' A margin above zero in either field switches the method from OCR to
                        ' preconsolidation margin.
                        If Dump_Empty > 0 Then Temp = "Use preconsolidation margin, Δσ‘"
                        If Dump_Filled > 0 Then Temp = "Use preconsolidation margin, Δσ‘"
                        Call cVariables.Set_Base_Variable(Temp, 704, Layerfilepntr, 0, 1)
                        'Set default analysis parameters
                        Call cVariables.Set_Base_Variable("Static", 133, 110, 0, 1)
                        Call cVariables.Set_Base_Variable(array(14), 228, Layerfilepntr, 0, 1)
                        Call cVariables.Set_Base_Variable(array(15), 229, Layerfilepntr, 0, 1)
                        Dim pmb As Double
                        pmb = CDbl(array(16))
                        pmb *= Cvrt_Margin
                        Call cVariables.Set_Base_Variable(pmb, 230, Layerfilepntr, 0, 1)
                        Dim pmbs As Double
                        pmbs = CDbl(array(17))
                        pmbs *= Cvrt_Margin
                        Call cVariables.Set_Base_Variable(pmbs, 231, Layerfilepntr, 0, 1)
                        Call cVariables.Set_Base_Variable(array(18), 233, Layerfilepntr, 0, 1)
                        Call cVariables.Set_Base_Variable(array(19), 234, Layerfilepntr, 0, 1)
                        Dim sl As Double
                        sl = CDbl(array(20))
                        sl *= Cvrt_Margin
                        Call cVariables.Set_Base_Variable(sl, 235, Layerfilepntr, 0, 1)
                        Dim sls As Double
                        sls = CDbl(array(21))
                        sls *= Cvrt_Margin
                        Call cVariables.Set_Base_Variable(sls, 236, Layerfilepntr, 0, 1)
                        ' Only the top value decides the method, so a top of 0 selects the
                        ' resistance coefficient even when the bottom value is nonzero.
                        If sl = 0 Then
                            Call cVariables.Set_Base_Variable("Use resistance coefficient, Nt", 232, Layerfilepntr, 0, 1)
                        Else
                            Call cVariables.Set_Base_Variable("Use unit resistance, rt", 232, Layerfilepntr, 0, 1)
                        End If
                        Dim lzz As Double
                        lzz = CDbl(array(22))
                        lzz *= Cvrt_Thickness
                        Call cVariables.Set_Base_Variable(lzz, 921, Layerfilepntr, 0, 1)
                        ' total_layers counts kept layers only, so slot k of the three arrays
                        ' belongs to the k-th kept layer, not the k-th record.
                        total_layers += 1
                        qwGroupID(total_layers) = Layerfilepntr
                        tz(total_layers) = array(23)       '...t-z function
                        qz(total_layers) = array(24)       '...q-z function
                        Dim bool As Boolean
                        bool = True
                        ' Each top/bottom pair is compared as text, so "1" and "1.0" count as
                        ' different and select interpolation; layer averages are used only when
                        ' all eight pairs are equal. Fields 8 and 9 are compared after being
                        ' raised above.
                        If CStr(array(6)) <> CStr(array(7)) Then bool = False
                        If CStr(array(8)) <> CStr(array(9)) Then bool = False

                        If CStr(array(10)) <> CStr(array(11)) Then bool = False
                        If CStr(array(12)) <> CStr(array(13)) Then bool = False

                        If CStr(array(14)) <> CStr(array(15)) Then bool = False
                        If CStr(array(16)) <> CStr(array(17)) Then bool = False

                        If CStr(array(18)) <> CStr(array(19)) Then bool = False
                        If CStr(array(20)) <> CStr(array(21)) Then bool = False

                        Dim Temp6 As String
                        Temp6 = "Use layer average values"
                        If bool = False Then Temp6 = "Interpolate between top and bottom"
                        Call cVariables.Set_Base_Variable(Temp6, 206, Layerfilepntr, 0, 1)
                    End If
                End If
            Next

            ' Rebuilt here so that the pore pressure step below can read, from xDeclare.LayerInfo,
            ' the depths of the layers just imported.
            Call frmTreeGrid.Update_LayerInfo_Array()
            'Pore Pressure
            Dim ip As Integer
            ' Pass 1 writes the initial condition into the existing group 131, and pass 2 creates
            ' a new "Pore Pressure" set for the final condition.
            For ip = 1 To 2
                Dim Pore_Pressure_Elevation As Double = 0.0#
                Dim Title As String = "Unspecified"
                Dim Condition As String = "Hydrostatic"
                Dim sText As String = ""
                Dim Number_Ejections As Integer = 0
                If (ip = 1) Then
                    'initial condition
                    Title = "Initial Condition"
                    Pore_Pressure_Elevation = Initial_Condition * Cvrt_Depth
                    LayerTitle = 131
                    Call cVariables.Set_Base_Variable(Title, 501, LayerTitle, 0, 1)
                    Call frmTreeGrid.Update_Node_Text(LayerTitle, Title)
                Else
                    Title = "Final Condition"
                    Pore_Pressure_Elevation = Final_Condition * Cvrt_Depth
                    LayerTitle = cData_Action.Add_New_Set_Of_Data("Pore Pressure", Title)
                    Call cVariables.Set_Base_Variable(Title, 502, LayerTitle, 0, 1)
                End If
                Input(fn, DataItem(0))              'read the line"initial condition" - blank line

                Call cVariables.Set_Base_Variable(Pore_Pressure_Elevation, 511, LayerTitle, 0, 1)
                ueber = 507
                Input(fn, DataItem(ueber))     'Condition flag
                ' A non-negative flag means non-hydrostatic, and a negative flag keeps the default
                ' of hydrostatic.
                If CInt(DataItem(ueber)) >= 0 Then Condition = "Non-Hydrostatic"
                Call cVariables.Set_Base_Variable(Condition, ueber, LayerTitle, 0, 1)

                Select Case Condition
                    ' Hydrostatic: the 20 × 6 per-layer fields are read and discarded, and two
                    ' points are recorded.
                    Case "Hydrostatic"       'read up the the 20th layer because UNISETTLE allowed for 20 strata

                        For n = 1 To 20     'read up the the 20th layer because UNISETTLE allowed for 20 strata
                            For m = 1 To 6    'you are reading six junk useless variables
                                Input(fn, DataItem(0))     '...Nada
                            Next m
                        Next n
                        Number_Ejections = 2

                        Call cVariables.Set_Base_Variable(Number_Ejections, 516, LayerTitle, 0, 1)
                    Case "Non-Hydrostatic"
                        ' For each imported layer, up to LayerInfo(0).Count, two points are
                        ' written: one at the layer's top depth and one at its bottom depth, each
                        ' with a converted height from the file, while the beta fields are
                        ' discarded. For example, 3 layers give 6 points. Records beyond the layer
                        ' count are read and discarded so the file stays aligned.
                        For n = 1 To 20
                            If n <= xDeclare.LayerInfo(0).Count Then
                                ' Need to account for later used pore pressures which are stilll in the varable array

                                Number_Ejections += 1

                                Call cVariables.Set_Base_Variable(xDeclare.LayerInfo(n).Depth_Top, 517, LayerTitle, Number_Ejections, 1)
                                ueber = 518

                                Input(fn, DataItem(ueber))
                                DataItem(ueber) = CDbl(DataItem(ueber)) * Cvrt_Height
                                Call cVariables.Set_Base_Variable(DataItem(ueber), ueber, LayerTitle, Number_Ejections, 1)
                                Input(fn, DataItem(0))       'beta
                                Input(fn, DataItem(0))       'beta sat

                                Number_Ejections += 1

                                Call cVariables.Set_Base_Variable(xDeclare.LayerInfo(n).Depth_Bot, 517, LayerTitle, Number_Ejections, 1)
                                ueber = 518

                                Input(fn, DataItem(ueber))
                                DataItem(ueber) = CDbl(DataItem(ueber)) * Cvrt_Height
                                Call cVariables.Set_Base_Variable(DataItem(ueber), ueber, LayerTitle, Number_Ejections, 1)
                                Input(fn, DataItem(0))       'beta
                                Input(fn, DataItem(0))       'beta sat
                            Else
                                For m = 1 To 6    'you are reading six junk useless variables
                                    Input(fn, DataItem(0))   '   ....Nada
                                Next m

                            End If
                        Next n
                End Select
                'End read up the the 20th layer

                For i = 1 To Number_Ejections
                    ' Computes the equivalent pressure for each point from its 518 value; this
                    ' runs only after every point has been stored.
                    Call cPore_Action.Calculate_Equivalent_Pressure(518, LayerTitle, i)
                Next i

                Call cVariables.Set_Base_Variable(Number_Ejections, 516, LayerTitle, 0, 1)
            Next ip


        Catch ex As Exception
            cAdmin.AppLog.Add("...Error in UniPile_4_0_Soil_Data()...")
            cAdmin.AppLog.Add("...Exception: " & ex.Message)
            Error_Message(1) = "Unknown error while attempting to import data.  "
            Error_Message(1) += "File format might be invalid or data might be corrupted."
            Error_Message(1) += Environment.NewLine & Environment.NewLine
            Error_Message(1) += "You might be required to reset your data before continuing."
        End Try

        ' Slots 2 and 3 are set even after an error, and UniPile_4_0_Load_Data sets slot 3 again.
        If MsgDisplay Then Error_Message(2) = "Not all soil layers were imported."
        Error_Message(3) = "Some concepts have been revised from earlier versions.  "
        Error_Message(3) += "Please review all your data and revise them in accordance with this version.  "
        Error_Message(3) += "Refer to the user manual for the various changes affecting your old data file."

        ' Continues reading the same file from where the pore pressure block ended. When this call
        ' opened the file, fn is 3 by now, so Load_Data neither reopens nor closes it, and this
        ' method closes it afterwards. The array returned replaces Error_Message.
        Error_Message = UniPile_4_0_Load_Data(FilePath, fn, Append)

        If CloseFile Then FileClose(fn)

        UniPile_4_0_Soil_Data = Error_Message

    End Function

    ''' <summary>
    ''' Reads the loads and excavations block of a legacy text file (40 records of each), reads
    ''' through the ejection block only to skip it, and appends positive depths to the list held in
    ''' group 402. Opening and closing follow the fn rule. When called from UniPile_4_0_Soil_Data,
    ''' it continues on that method's open file.
    ''' </summary>
    Friend Function UniPile_4_0_Load_Data(ByVal FilePath As String, ByVal fn As Integer, ByVal Append As Boolean) As String()
        'If you open a file stream and then pass the pointer here, make sure set "fn" to the file's pointer.
        'Otherwise, set "fn" to 0 and this fucntion will just use the hard coded pointer of 3.
        'Just remember that it must close all of the files it opens within here.
        'If you pass a stream, DO NOT close it up/this does not close the stream.

        Const npts = 11
        Dim AddTitleCounter As Boolean = False
        Dim LayerTitle As Integer = 0
        Dim TotalLayers As Integer = 0
        Dim CloseFile As Boolean = False
        Dim DataItem(1) As Object
        Dim DataString As String = ""
        Dim UseData As Boolean

        'If fn has not been set, make it 3.
        If fn < 1 Then CloseFile = True
        If CloseFile Then fn = 3

        Try
            '============================Load types - Loads and Excavations===========================
            'Load data
            If CloseFile Then
                FileClose(fn)
                FileOpen(fn, FilePath, OpenMode.Input)
            End If
            If Not Append Then Call cData_Action.Delete_Data_Group("frmLoad")
            If Not Append Then Call cData_Action.Delete_Data_Group("frmExcv")
            Input(fn, DataItem(0))      '0 - Tilte line for the Load data
            ' The load distribution in group 110 is set whenever load data is read, including when
            ' appending.
            Call cVariables.Set_Base_Variable("2:1 Distribution", 131, 110, 0, 1)
            For i = 1 To 40             '1 to 40 is the number of loads UniSettle 4.0 allows
                System.Windows.Forms.Application.DoEvents()
                Dim array(11) As Object
                Dim [Continue] As Boolean = False
                array(1) = LineInput(fn)    'read the load number
                For j = 2 To npts
                    Input(fn, array(j))
                Next j
                Dim text As String
                text = Trim(array(1))
                ' A load is kept if it has a title or a nonzero field 2; unlike excavations, a
                ' negative value also counts.
                If Len(text) > 0 Then [Continue] = True
                If Len(text) < 1 Then text = "Unspecified"
                Dim dtemp As Double
                dtemp = array(2)
                If dtemp <> 0.0# Then [Continue] = True
                'Add data to file loading
                'At the first instant that we read something, it meets the criteria
                'to be added to the program.
                If [Continue] Then
                    LayerTitle = cData_Action.Add_New_Set_Of_Data("Load", text)
                    Call cVariables.Set_Base_Variable(text, 602, LayerTitle, 0, 1)
                    Dim Load_Type As String
                    Load_Type = "Rectangle"
                    Call cVariables.Set_Base_Variable(Load_Type, 607, LayerTitle, 0, 1)
                    Dim wv As Boolean
                    wv = False
                    ' Negative fields 9 and 10 set wv and lv. With only wv set, the load is
                    ' enabled with lb "0" and the counter-effect warning is raised. With only lv
                    ' set, it is enabled with lb "1.0". With neither, "Disable" is stored and also
                    ' passed to the tree node. With both, it is enabled with lb "0".
                    If CInt(array(9)) < 0 Then wv = True
                    Dim lv As Boolean
                    lv = False
                    If CInt(array(10)) < 0 Then lv = True
                    Dim lb As String
                    lb = "0"
                    Dim counter_loads As String
                    counter_loads = "Enable"
                    If wv = True And lv = False Then AddTitleCounter = True
                    If wv = False And lv = True Then
                        lb = "1.0"
                    End If
                    If wv = False And lv = False Then          'variable set so that load does not have a counter effect
                        counter_loads = "Disable"
                    End If
                    Call cVariables.Set_Base_Variable(lb, 604, LayerTitle, 0, 1)
                    Call cVariables.Set_Base_Variable(counter_loads, 605, LayerTitle, 0, 1)
                    If counter_loads = "Disable" Then Call frmTreeGrid.Enable_Disable_Node(LayerTitle, counter_loads)
                    Dim Utemp As Double
                    Utemp = CDbl(array(6)) * Cvrt_Depth
                    Call cVariables.Set_Base_Variable(Utemp, 623, LayerTitle, 0, 1)
                    Dim Forces(1) As Double
                    Dim moments(1) As Double
                    Dim Widths(1) As Double
                    ' Each load gets one row at index 1, with zero force, zero moment, and the
                    ' converted field 3 as its width.
                    Forces(1) = 0.0#
                    moments(1) = 0.0#
                    Widths(1) = CDbl(array(3)) * Cvrt_Area_Load
                    Call cVariables.Set_Base_Variable(Forces(1), 645, LayerTitle, 1, 1)
                    Call cVariables.Set_Base_Variable(moments(1), 646, LayerTitle, 1, 1)
                    Call cVariables.Set_Base_Variable(Widths(1), 632, LayerTitle, 1, 1)

                    Dim Length_Along As Double
                    Length_Along = CDbl(array(4)) * Cvrt_Dim
                    Call cVariables.Set_Base_Variable(Length_Along, 627, LayerTitle, 0, 1)
                    Dim Distance_Perpendicuar As Double
                    Distance_Perpendicuar = CDbl(array(5)) * Cvrt_Dim
                    Call cVariables.Set_Base_Variable(Distance_Perpendicuar, 624, LayerTitle, 0, 1)
                End If
            Next i
            '....excav data
            Input(fn, DataItem(0))      '0 - Tilte line for the excavation data
            For i = 1 To 40             '1 to 40 is the number of excavations it allows
                System.Windows.Forms.Application.DoEvents()
                Dim array(9) As Object
                Dim [Continue] As Boolean = False
                array(1) = LineInput(fn)    'read the excavation number
                For n = 2 To 9
                    Input(fn, array(n))
                Next n
                Dim text As String
                text = Trim(array(1))
                If Len(text) > 0 Then [Continue] = True
                If Len(text) < 1 Then text = "Unspecified"
                Dim dtemp As Double
                dtemp = array(4)
                ' An excavation is kept if it has a title or a positive field 4.
                If dtemp > 0.0# Then [Continue] = True
                'Add data to file excavation
                If [Continue] Then
                    LayerTitle = cData_Action.Add_New_Set_Of_Data("Excavation", text)
                    Call cVariables.Set_Base_Variable(text, 601, LayerTitle, 0, 1)
                    Dim Excv_Type As String
                    Excv_Type = "Rectangle"
                    Call cVariables.Set_Base_Variable(Excv_Type, 606, LayerTitle, 0, 1)
                    Dim ib As Boolean
                    ib = False
                    ' Fields 7 and 8 follow the same four-way rule as the load flags wv and lv.
                    If CInt(array(7)) < 0 Then ib = True
                    Dim sc As Boolean
                    sc = False
                    If CInt(array(8)) < 0 Then sc = True
                    Dim lb As String
                    lb = "0"
                    Dim counter_loads As String
                    counter_loads = "Enable"
                    If ib = True And sc = False Then AddTitleCounter = True
                    If ib = False And sc = True Then
                        lb = "1.0"
                    End If
                    If ib = False And sc = False Then          'variable set so that load does not have a counter effect
                        counter_loads = "Disable"
                    End If
                    Call cVariables.Set_Base_Variable(lb, 604, LayerTitle, 0, 1)
                    Call cVariables.Set_Base_Variable(counter_loads, 605, LayerTitle, 0, 1)
                    If counter_loads = "Disable" Then Call frmTreeGrid.Enable_Disable_Node(LayerTitle, counter_loads)
                    Dim Utemp As Double
                    Utemp = CDbl(array(4)) * Cvrt_Depth
                    Call cVariables.Set_Base_Variable(Utemp, 622, LayerTitle, 0, 1)

                    Dim Forces(1) As Double
                    Dim moments(1) As Double
                    Forces(1) = 0.0#
                    moments(1) = 0.0#
                    Call cVariables.Set_Base_Variable(Forces(1), 645, LayerTitle, 1, 1)
                    Call cVariables.Set_Base_Variable(moments(1), 646, LayerTitle, 1, 1)
                    Dim Length_Along As Double
                    Length_Along = CDbl(array(2)) * Cvrt_Dim
                    Call cVariables.Set_Base_Variable(Length_Along, 627, LayerTitle, 0, 1)
                    Dim Distance_Perpendicuar As Double
                    Distance_Perpendicuar = CDbl(array(3)) * Cvrt_Dim
                    Call cVariables.Set_Base_Variable(Distance_Perpendicuar, 624, LayerTitle, 0, 1)
                End If
            Next i

            'Ejection data
            Input(fn, DataItem(0))           '0 -Ejection Data text line
            ' The ejection block is read only to keep the file aligned: a header, one line, a
            ' count, three fields per ejection group, and then six more fields.
            DataItem(0) = LineInput(fn)
            Input(fn, DataItem(0))           '0 - Number of ejections
            Dim num_ejections As Integer
            num_ejections = CInt(DataItem(0))
            For j = 1 To num_ejections
                Input(fn, DataItem(0))           '0 - Title of ejection group
                Input(fn, DataItem(0))           '0 - Pore pressure elevation
                Input(fn, DataItem(0))           '0 - Pore pressure 
            Next j
            For i = 1 To 6
                Input(fn, DataItem(0))
            Next i
            'Pore pressure data

            Input(fn, DataItem(0))
            Input(fn, DataItem(0))
            LayerTitle = 402
            ' Group 402 holds a list of depths, with the count under 923. When appending, new rows
            ' continue after the stored count; otherwise the list restarts with row 1 at depth 0
            ' and blank text.
            TotalLayers = CInt(cVariables.Get_Base_Variable(923, 402, 0, 1))
            If Not Append Then
                TotalLayers = 1
                Call cVariables.Set_Base_Variable(0, 924, LayerTitle, TotalLayers, 1)
                Call cVariables.Set_Base_Variable("", 925, LayerTitle, TotalLayers, 1)
            End If

            ' Reads ten records of two fields each; the second field is a depth, which is
            ' converted and appended only when positive. For example, when not appending with
            ' metric units, depths 2 and 5 plus eight zeros give rows 2 and 3 and a count of 3.
            For i = 1 To 10
                Input(fn, DataItem(0))
                Input(fn, DataItem(0))
                Dim Temp As Double
                Temp = CDbl(DataItem(0)) * Cvrt_Depth

                If Temp > 0 Then
                    TotalLayers += 1
                    Call cVariables.Set_Base_Variable(Temp, 924, LayerTitle, TotalLayers, 1)
                    Call cVariables.Set_Base_Variable("", 925, LayerTitle, TotalLayers, 1)
                End If
            Next i
            Call cVariables.Set_Base_Variable(TotalLayers, 923, LayerTitle, 0, 1)
        Catch ex As Exception
            cAdmin.AppLog.Add("...Error in UniPile_4_0_Load_Data()...")
            cAdmin.AppLog.Add("...Exception: " & ex.Message)
            Error_Message(1) = "Unknown error while attempting to import data.  "
            Error_Message(1) += "File format might be invalid or data might be corrupted."
            Error_Message(1) += Environment.NewLine & Environment.NewLine
            Error_Message(1) += "You might be required to reset your data before continuing."
        End Try

        ' When set, this replaces any slot 2 warning left by the soil reader, because both methods
        ' write to the same array.
        If AddTitleCounter Then
            Error_Message(2) = "Some loads or excavations were originally marked as INITIAL only.  "
            Error_Message(2) += "Please review and add counter-effect as necessary."
        End If

        Error_Message(3) = "Some concepts have been revised from earlier versions.  "
        Error_Message(3) += "Please review all your data and revise them in accordance with this version.  "
        Error_Message(3) += "Refer to the user manual for the various changes affecting your old data file."

        If CloseFile Then FileClose(fn)

        UniPile_4_0_Load_Data = Error_Message

    End Function

    ''' <summary>
    ''' Replaces all data with the contents of a full legacy text file. It clears every group,
    ''' including cone data, opens the file on number 3, reads the title page, and then runs the
    ''' soil (which includes loads), pile and function readers in file order on that same open file.
    ''' Afterwards it links each layer to its t-z and q-z function names and sets the design units
    ''' from the soil section's units.
    ''' </summary>
    Friend Function UniPile_4_0_All_Data(ByVal FilePath As String) As String()

        Dim fn As Integer
        Dim DataItem(0) As Object

        fn = 3

        Call cData_Action.Delete_Data_Group("frmLayer")
        Call cData_Action.Delete_Data_Group("frmPore")
        Call cData_Action.Delete_Data_Group("frmCone")
        Call cData_Action.Delete_Data_Group("frmLoad")
        Call cData_Action.Delete_Data_Group("frmExcv")
        Call cData_Action.Delete_Data_Group("frmPile")
        Call cData_Action.Delete_Data_Group("frmPile_Group")
        Call cData_Action.Delete_Data_Group("frmFunction")
        'Reset the cone data existence flag.
        cUniCone.Cone_Data_Exist = False

        Try
            'load the soil data
            FileClose(fn)
            FileOpen(fn, FilePath, OpenMode.Input)
            Input(fn, DataItem(0))
            Input(fn, DataItem(0))
            'set up the title page
            Dim VarID() As Integer
            VarID = {101, 102, 111, 104, 114, 115, 116}
            Dim i As Integer
            ' The seven title lines map in order onto the variable IDs above, all in group 100.
            For i = 0 To 6
                DataItem(0) = LineInput(fn)
                Call cVariables.Set_Base_Variable(DataItem(0), VarID(i), 100, 0, 1)
            Next i
            'load data into the data structure-varaible arrays
            'soil data
            Error_Message = UniPile_4_0_Soil_Data(FilePath, fn, False)
            ' Each later reader runs only while slot 1 is empty, so a fatal error in one section
            ' skips the rest, whose fields would otherwise be read at the wrong positions.
            If Len(Error_Message(1)) < 1 Then Error_Message = UniPile_4_0_Pile_Data(FilePath, fn, False)
            If Len(Error_Message(1)) < 1 Then Error_Message = UniPile_4_0_Function_Data(FilePath, fn, False)
            Dim GroupID As Integer
            ' Writes "f (n)" names that match those given by UniPile_4_0_Function_Data; for
            ' example, a layer with tz of 2 gets "f (2)" under 291. The loop runs up to
            ' LayerInfo(0).Count over the qwGroupID, tz and qz entries filled by the soil reader.
            For j = 1 To xDeclare.LayerInfo(0).Count
                GroupID = qwGroupID(j)
                Dim Tz1 As String
                Tz1 = "f (" & tz(j) & ")"
                Call cVariables.Set_Base_Variable(Tz1, 291, GroupID, 0, 1)
                Dim qz1 As String
                qz1 = "f (" & qz(j) & ")"
                Call cVariables.Set_Base_Variable(qz1, 292, GroupID, 0, 1)
            Next
            FileClose(fn)

            ' Only "Metric" gives SI; any other value, including empty, gives Customary US. This
            ' is the reverse of the XML readers, which treat unknown units as SI.
            Select Case Design_Units
                Case "Metric"
                    Call cToolbar.Set_Design_Units("SI")
                Case Else
                    Call cToolbar.Set_Design_Units("Customary US")
            End Select

        Catch ex As Exception
            ' The file is closed here on error as well, because this method opened it.
            FileClose(fn)
            cAdmin.AppLog.Add("...Error in UniPile_4_0_All_Data()...")
            cAdmin.AppLog.Add("...Exception: " & ex.Message)
            Error_Message(1) = "Unknown error while attempting to import data.  "
            Error_Message(1) += "File format might be invalid or data might be corrupted."
            Error_Message(1) += Environment.NewLine & Environment.NewLine
            Error_Message(1) += "You might be required to reset your data before continuing."
        End Try

        UniPile_4_0_All_Data = Error_Message

    End Function

    ''' <summary>
    ''' Sets every Cvrt_ multiplier from a section's units text, compared case-insensitively.
    ''' "METRIC" makes each of them 1 except Cvrt_Margin, which becomes 1000; any other text,
    ''' including empty, gives the customary set. For example, a customary margin of 2 becomes 2 *
    ''' 47880.258889 = 95760.517778.
    ''' </summary>
    Private Sub Get_Convertion_Factors(ByVal Units As String)

        Select Case UCase(Units)

            Case "METRIC"
                Cvrt_Density = 1
                Cvrt_Gravity = 1
                Cvrt_Diam = 1
                Cvrt_Depth = 1
                Cvrt_XY = 1
                Cvrt_Thickness = 1
                Cvrt_Margin = 1000#
                Cvrt_Height = 1
                Cvrt_Point_Load = 1
                Cvrt_Line_Load = 1
                Cvrt_Area_Load = 1
                Cvrt_Dim = 1
                Cvrt_Area = 1
                Cvrt_Area_Length = 1
                Cvrt_Modulus = 1

            Case Else   'Customary US
                Cvrt_Density = 16.018463306
                Cvrt_Gravity = 1#
                Cvrt_Diam = 25.4
                Cvrt_Depth = 0.3048
                Cvrt_XY = 0.3048
                Cvrt_Thickness = 0.3048
                Cvrt_Margin = 47880.258889
                Cvrt_Height = 0.3048
                Cvrt_Point_Load = 4.4482216
                Cvrt_Line_Load = 14.5937
                Cvrt_Area_Load = 47.880259
                Cvrt_Dim = 0.3048
                Cvrt_Area = 0.092903
                Cvrt_Area_Length = 0.3048
                Cvrt_Modulus = 6.89465

        End Select

    End Sub

    ''' <summary>
    ''' Rewrites a numeric string so that its decimal mark matches xDeclare.Decimal_Separator, but
    ''' only for variables whose VariableInfo entry has VarType 2; other types are returned
    ''' unchanged. Whichever of "." and "," appears later is taken as the decimal mark, and the
    ''' other is treated as a thousands mark and dropped. Any exception returns the input unchanged.
    ''' </summary>
    Friend Function Validate_Decimal_Separator(ByVal Value As String, ByVal VarID As Integer) As String

        Dim v As String = Value
        ' The variable ID is turned into a VariableInfo index through RevVarID.
        Dim DataTypeID As Integer = RevVarID(VarID)

        With VariableInfo(DataTypeID)
            Select Case .VarType
                Case 2
                    Try
                        Dim Tpos As Integer = v.IndexOf(".")
                        Dim Cpos As Integer = v.IndexOf(",")
                        ' Both marks are first swapped to the placeholders t and d so that the two
                        ' replacements cannot overwrite each other. For example, "1,234.5" has
                        ' Tpos 5 > Cpos 1, giving "1t234d5", which ends as "1234" plus the
                        ' separator plus "5"; "1.234,5" gives the same result. "3,5" has Tpos -1,
                        ' so the comma is taken as the decimal mark.
                        If Tpos > Cpos Then
                            v = v.Replace(",", "t")
                            v = v.Replace(".", "d")
                        Else
                            v = v.Replace(".", "t")
                            v = v.Replace(",", "d")
                        End If
                        v = v.Replace("t", "")
                        v = v.Replace("d", xDeclare.Decimal_Separator)
                    Catch ex As Exception
                        'do nothing.
                        v = Value
                    End Try
            End Select
        End With

        Validate_Decimal_Separator = v

    End Function

#End Region

End Class
