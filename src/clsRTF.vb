''' <summary>
''' A RichTextBox with no border or scroll bars that draws its own formatted content onto a Graphics
''' surface using the Win32 EM_FORMATRANGE message. It also turns &lt;s:…&gt; and &lt;S:…&gt;
''' markers into RTF subscript and superscript groups. RenderTo renders into a fixed-size bitmap
''' through RenderToDirect, which converts the rectangle to twips and sends the message.
''' </summary>
Public Class clsRTF
    Inherits System.Windows.Forms.RichTextBox

    ''' <summary>
    ''' Mirrors the Win32 FORMATRANGE layout. Each Rectangle is marshalled as left, top, right,
    ''' bottom in twips, so its Width and Height fields must carry the right and bottom coordinates.
    ''' </summary>
    Public Structure FORMATRANGE
        Public hdc As IntPtr
        Public hdcTarget As IntPtr
        Public rc As Rectangle
        Public rcPage As Rectangle
        Public cpMin As Integer
        Public cpMax As Integer
    End Structure
    Private Const WM_USER As Integer = &H400
    Private Const EM_FORMATRANGE As Integer = WM_USER + 57

    ''' <summary>
    ''' The ByRef overload passes a filled FORMATRANGE for rendering, while the IntPtr overload
    ''' below lets lParam be sent as zero.
    ''' </summary>
    Declare Auto Function SendMessageFormatRange Lib "USER32.DLL" Alias "SendMessage" _
                            (ByVal hWnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, _
                            ByRef lParam As FORMATRANGE) As IntPtr

    Private Declare Auto Function SendMessageFormatRange Lib "USER32.DLL" Alias "SendMessage" _
                            (ByVal hWnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, _
                            ByVal lParam As IntPtr) As IntPtr

    ''' <summary>
    ''' Replaces tags such as &lt;s:2&gt; and &lt;S:2&gt;. The Binary comparison is case-sensitive,
    ''' which is what lets lowercase s select subscript and uppercase S select superscript. Example:
    ''' "&lt;s:2&gt;" gives Code "s:", text "2" and the result "{\fs20\sub 2}". String.Replace
    ''' changes every identical occurrence of a tag at once, and other tags are left unchanged.
    ''' Scanning stops when no "&gt;" lies at least two characters after "&lt;", or after six tags.
    ''' </summary>
    Friend Function Validate_RTF_String(ByVal RTF_String As String) As String

        Dim Result_Validate_Rtf_String As String
        Dim Start_Pos As Integer
        Dim RTF_String_Replacement As String
        Dim RTF_ReplaceString As Boolean
        Dim RTF_Start_Pos As Integer
        Dim Find_String As String
        Dim Replace_String As String
        Dim Find_Loop As Integer
        Result_Validate_Rtf_String = RTF_String
        Find_String = ""
        RTF_String_Replacement = ""
        RTF_ReplaceString = False
        Find_Loop = 0
        RTF_Start_Pos = 1
        Do While (True)
            
            Start_Pos = InStr(RTF_Start_Pos, RTF_String, "<", CompareMethod.Binary)
            ' <S:                or                    <S://   (Starting Code)
            If (Start_Pos >= 1 And InStr(RTF_Start_Pos, RTF_String, ">", CompareMethod.Binary) >= Start_Pos + 2) Then
                RTF_Start_Pos = InStr(RTF_Start_Pos, RTF_String, ">", CompareMethod.Binary)
                Find_String = Mid(RTF_String, Start_Pos, RTF_Start_Pos - Start_Pos + 1)
                Dim Code As String
                Code = Mid(Find_String, 2, 2)
                ' For the shortest accepted tag, three characters such as "<a>", Len - 4 is -1.
                ' Max clamps it to 0 because Mid rejects a negative length.
                Replace_String = Mid(Find_String, 4, Math.Max(Len(Find_String) - 4, 0))
                Select Case Code
                    Case "s:"
                        RTF_String_Replacement = "{\fs20\sub " & Replace_String & "}"
                        RTF_ReplaceString = True
                    Case "S:"
                        RTF_String_Replacement = "{\fs20\super " & Replace_String & "}"
                        RTF_ReplaceString = True
                    Case Else
                        RTF_String_Replacement = Find_String
                        RTF_ReplaceString = False
                End Select
                If RTF_ReplaceString Then
                    RTF_String = RTF_String.Replace(Find_String, RTF_String_Replacement)
                End If
                Find_Loop = Find_Loop + 1
                If Find_Loop > 5 Then
                    Exit Do
                End If
            Else
                Exit Do
            End If
        Loop
        Result_Validate_Rtf_String = RTF_String
        Validate_RTF_String = Result_Validate_Rtf_String
    End Function
    Public Sub New()
        MyBase.New()
        Me.BorderStyle = BorderStyle.None
        ScrollBars = RichTextBoxScrollBars.None
    End Sub

    '  ' Function Validate_RTF_String - Check for <S: Replace with {\fs20\sub or \super }
    '  '                               ( and replace    <S: with {fs20\super
    '  '                                               and >    with }
    Public Sub RenderTo(ByVal g As System.Drawing.Graphics, ByVal rc As System.Drawing.Rectangle, ByVal Corr_X As Integer)
        ' The size is forced to 450 by 25 pixels whatever the caller passes, and only the position
        ' of rc is kept.
        rc.Width = 450
        rc.Height = 25
        ' Output goes to an off-screen bitmap first, so it is clipped to that size when drawn at
        ' rc.
        Dim bmp As New Bitmap(rc.Width, rc.Height)
        Dim newGraph As Graphics
        Dim bmRect As System.Drawing.Rectangle = New System.Drawing.Rectangle(0, 0, rc.Width, rc.Height)

        newGraph = Graphics.FromImage(bmp)
        RenderToDirect(newGraph, bmRect, Corr_X)
        g.DrawImage(bmp, rc, bmRect, GraphicsUnit.Pixel)
        newGraph.Dispose()
        bmp.Dispose()
    End Sub

    Public Sub RenderToDirect(ByVal g As System.Drawing.Graphics, ByVal rc As System.Drawing.Rectangle, ByVal Corr_X As Integer)
        Dim h As Integer
        h = 2
        ' Pixels convert to twips at 1440 per inch, so at 96 DPI an X of 10 becomes 150. h moves
        ' the text 2 pixels down and Corr_X moves it sideways.
        rc.X = (rc.X + Corr_X) * 1440 / g.DpiX
        rc.Y = (rc.Y + h) * 1440 / g.DpiY
        ' Width and Height become the right and bottom edges, which FORMATRANGE expects in those
        ' positions.
        rc.Width = rc.X + (rc.Width * 1440 / g.DpiX)
        rc.Height = rc.Y + (rc.Height * 1440 / g.DpiY)

        Dim hdc As IntPtr
        Dim lparam As FORMATRANGE
        Dim wpar As Integer

        ' GetHdc locks the Graphics until ReleaseHdc, so g must not be drawn on in between.
        hdc = g.GetHdc
        lparam = New FORMATRANGE
        lparam.hdc = hdc
        lparam.hdcTarget = hdc
        lparam.rc = rc
        lparam.rcPage = rc
        lparam.cpMin = 0
        ' A cpMin of 0 with a cpMax of -1 selects all text.
        lparam.cpMax = -1
        ' A nonzero wParam renders the text rather than only measuring it.
        wpar = 1

        SendMessageFormatRange(Me.Handle, EM_FORMATRANGE, wpar, lparam)
        ' A zero lParam frees the formatting information the control cached from the previous
        ' call.
        SendMessageFormatRange(Me.Handle, EM_FORMATRANGE, 0, IntPtr.Zero)
        g.ReleaseHdc(hdc)
    End Sub
End Class
