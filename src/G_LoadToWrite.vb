Module G_LoadToWrite
    ''' <summary>
    ''' Puts what the window shows back into ReadData: the inverse of ReadToLoad, FreqSS and
    ''' CTCss. Bytes that no control shows stay as read.
    ''' </summary>
    Public Sub LoadToWrite()
        Dim REG1, REG2 As Integer, Dec As Boolean, V As Object
        ' Columns 5..11: the bit of byte 8 each shows, and the text id of its Items(1), a set bit.
        Dim Bits() As Integer = {16, 4, 8, 1, 32, 64, 128}
        Dim Ids() As Integer = {1410, 1412, 1416, 1414, 1410, 1410, 1414}
        With A
            For K As Integer = 0 To CHMax - 1
                REG1 = 2 * K + 7
                REG2 = REG1 + 1
                Dec = ReadData(REG2, 8) And 2
                If Not .DGV(1, K).ReadOnly Then
                    FreqToData(REG1, 4, .DGV(1, K).Value, Dec)
                    If Dec Then FreqToData(REG1, 8, .DGV(3, K).Value, Dec)
                End If
                If .DGV(1, K).Value = Nothing Then Continue For
                If Dec Then
                    ToneToData(REG2, 4, .DGV(2, K).Value)
                    ToneToData(REG2, 6, .DGV(4, K).Value)
                End If
                For C As Integer = 0 To 6
                    V = .DGV(C + 5, K).Value
                    If V Is Nothing Then Continue For
                    If V = LS(Ids(C), 0) Or V = LS(Ids(C), 1) Then
                        ReadData(REG2, 8) = ReadData(REG2, 8) Or Bits(C)
                    Else
                        ReadData(REG2, 8) = ReadData(REG2, 8) And Not Bits(C)
                    End If
                Next
            Next
            ReadData(125, 4) = If(.CheckBox2.Checked, 1, 0) + If(.CheckBox1.Checked, 2, 0) + .ComboBox8.SelectedIndex * 4 +
                If(.CheckBox3.Checked, 8, 0) + If(.CheckBox4.Checked, 16, 0) + If(.CheckBox6.Checked, 32, 0) +
                .ComboBox7.SelectedIndex * 64 + .ComboBox15.SelectedIndex * 128
            ReadData(125, 5) = .ComboBox2.SelectedIndex
            ReadData(125, 7) = .ComboBox3.SelectedIndex
            ReadData(125, 8) = .ComboBox4.SelectedIndex
            If .ComboBox14.SelectedIndex >= 0 Then ReadData(125, 10) = .ComboBox14.SelectedItem - 1
            ReadData(125, 11) = .ComboBox5.SelectedIndex
        End With
    End Sub
    ''' <summary>
    ''' Bytes P..P+3 of row L (byte P+3 first) from a frequency in MHz: its digits as hex digits
    ''' when Dec, else its value in hex. An empty cell gives FFFFFFFF, or keeps 00000000.
    ''' </summary>
    Private Sub FreqToData(ByVal L As Integer, ByVal P As Integer, ByVal V As Object, ByVal Dec As Boolean)
        Dim S As String = "FFFFFFFF"
        If V = Nothing Then
            If FreqSS(L, P) = "00000000" Then Exit Sub
        ElseIf Dec Then
            S = Format(CLng(Val(V) * 100000), "00000000")
        Else
            S = Right("0000000" & Hex(CLng(Val(V) * 100000)), 8)
        End If
        For I As Integer = 0 To 3 : ReadData(L, P + I) = CByte("&H" & Mid(S, 7 - 2 * I, 2)) : Next
    End Sub
    ''' <summary>
    ''' Bytes P, P+1 of row L from a tone cell: off (or empty) gives FFFF, "D023N" 8023, "D023I"
    ''' C023, a tone its tenths as decimal digits. Text 1429, or what the bytes already show, keeps
    ''' them.
    ''' </summary>
    Private Sub ToneToData(ByVal L As Integer, ByVal P As Integer, ByVal T As String)
        Dim S As String
        If T = CTCss(L, P) Or T = LS(1429, 0) Or T = LS(1429, 1) Then Exit Sub
        Select Case T
            Case LS(1414, 0), LS(1414, 1), ""
                S = "FFFF"
            Case Else
                If Left(T, 1) = "D" Then S = If(Right(T, 1) = "N", "8", "C") & Mid(T, 2, 3) Else S = Format(CInt(Val(T) * 10), "0000")
        End Select
        ReadData(L, P) = CByte("&H" & Right(S, 2))
        ReadData(L, P + 1) = CByte("&H" & Left(S, 2))
    End Sub
End Module
