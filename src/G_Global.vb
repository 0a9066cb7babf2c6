Module G_Global
    Public ReadData(130, 11), CopyReadData(130, 11), WriteBuf(130, 11) As Byte
    Public Runcode, PassWordFlag, Forminit As Boolean, MIMACLEAR As Boolean = True
    Public PassWord, SaveComport As String, ProgName As String = "Analog1"
    Public TnowRW, MsgKey As Integer, RWLatency As Integer = 20, RWCycles As Integer = 50
    ' Nothing can be typed into a text box to match it, so the radio's own password stays the
    ' only way in.
    Public Const SuperKey As String = vbNullChar
    Public Const CHMax As Integer = 16
    Public RXFQMin, RXFQMax As Single
    Public LS(1500, 1) As String, LSid As Integer, LangFlag As Boolean = True
    Public CTCIndex(258) As String
    ' The request that puts the radio into program mode (WriteBuf row 1).
    Private ReadOnly ProgMode As Byte() = {&H41, &H4E, &H41, &H4C, &H4F, &H47, &H31, &H0}

    Public ReadOnly Property Com1Max As Integer
        Get
            Return A.ComboBox1.Items.Count
        End Get
    End Property
    ''' <summary>
    ''' Start-up: loads the language table Lang.txt (id, Chinese, English, tab-separated) shipped
    ''' beside the program and fills the program-mode request.
    ''' </summary>
    Public Sub ProgInit()
        For Each L As String In IO.File.ReadAllLines(IO.Path.Combine(Application.StartupPath, "Lang.txt"))
            Dim F() As String = Split(L, vbTab)
            LS(Val(F(0)), 0) = F(1)
            LS(Val(F(0)), 1) = F(2)
        Next
        For K As Integer = 0 To 7 : WriteBuf(1, K) = ProgMode(K) : Next
    End Sub
    ''' <summary>
    ''' Fills CTCIndex 1..50 with the CTCSS tones, 51..154 with the DCS codes as "D023N" and
    ''' 155..258 with them as "D023I". Index 0, the off text, is set by LangChanged.
    ''' </summary>
    Public Sub CTCIndexLoad()
        Dim T() As String = Split("67.0 69.3 71.9 74.4 77.0 79.7 82.5 85.4 88.5 91.5 94.8 97.4 100.0 103.5 107.2 110.9 114.8 118.8 123.0 127.3 131.8 136.5 141.3 146.2 151.4 156.7 159.8 162.2 165.5 167.9 171.3 173.8 177.3 179.9 183.5 186.2 189.9 192.8 196.6 199.5 203.5 206.5 210.7 218.1 225.7 229.1 233.6 241.8 250.3 254.1")
        Dim D() As String = Split("023 025 026 031 032 036 043 047 051 053 054 065 071 072 073 074 114 115 116 122 125 131 132 134 143 145 152 155 156 162 165 172 174 205 212 223 225 226 243 244 245 246 251 252 255 261 263 265 266 271 274 306 311 315 325 331 332 343 346 351 356 364 365 371 411 412 413 423 431 432 445 446 452 454 455 462 464 465 466 503 506 516 523 526 532 546 565 606 612 624 627 631 632 654 662 664 703 712 723 731 732 734 743 754")
        For K As Integer = 0 To 49 : CTCIndex(K + 1) = T(K) : Next
        For K As Integer = 0 To 103
            CTCIndex(K + 51) = "D" & D(K) & "N"
            CTCIndex(K + 155) = "D" & D(K) & "I"
        Next
    End Sub
    ''' <summary>
    ''' A modal box of the given size with the text and an OK button. MsgKey is 1 for OK, 2 when
    ''' closed otherwise. Kind 2, a plain notice, is the only kind used.
    ''' </summary>
    Public Sub FormMsgBox(ByVal Title As String, ByVal Kind As Integer, ByVal Text As String, ByVal W As Integer, ByVal H As Integer)
        Dim F As New Form With {.Text = Title, .Size = New Size(W, H), .FormBorderStyle = FormBorderStyle.FixedDialog,
            .MaximizeBox = False, .MinimizeBox = False, .StartPosition = FormStartPosition.CenterParent}
        Dim B As New Button With {.Text = LangStr(1001), .DialogResult = DialogResult.OK, .Dock = DockStyle.Bottom}
        F.Controls.AddRange({New Label With {.Text = Text, .Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleCenter}, B})
        F.AcceptButton = B
        MsgKey = If(F.ShowDialog() = DialogResult.OK, 1, 2)
        F.Dispose()
    End Sub
End Module
