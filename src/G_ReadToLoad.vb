''' <summary>
''' Copies the register image held in ReadData into A's channel grid and settings controls. Grid row
''' K takes its data from registers 2K+7 and 2K+8: FreqSS turns byte groups into eight hex digits
''' for the frequencies, CTCss formats the tone bytes, and single bits of byte 8 choose items 0 or 1
''' in the grid's combo columns. Register 125 then drives the check boxes and combo boxes. Bytes
''' that are out of range are reset inside ReadData, so the image afterwards matches what the
''' controls show. Forminit is held True for the whole load and cleared at the end.
''' </summary>
Module G_ReadToLoad
    Public ReadBeginL As Boolean = False
    Public Sub ReadToLoad()
        Dim REG1, REG2 As Integer
        Dim WR1, WR2 As String
        Dim DATATEMP As Byte

        Dim RxMHz As Single

        Forminit = True  '开始初始化各项参数
        With A
            .ComboBox14.Items.Clear()
            For K As Integer = 0 To .DGV.Rows.Count - 1
                ' For example, row 0 uses registers 7 and 8, and row 3 uses registers 13 and 14.
                REG1 = 2 * K + 7  '将信道顺序转换为通道在Read里的编号
                REG2 = REG1 + 1    '写频率时，一个信道的两个8位寄存器

                ' WR1 comes from bytes 4 to 7 of the first register and WR2 from bytes 8 to 11,
                ' with the highest byte first in each.
                WR1 = FreqSS(REG1, 4)  '调取频率值  存在转换后的16进制里面的   高8位+低8位
                WR2 = FreqSS(REG1, 8)

                DATATEMP = (ReadData(REG2, 8) And 2) \ 2  '调取通道2寄存器8的D1位，判断是窄带还是宽带
                If DATATEMP Then
                    '以下信道为宽带信道 

                    If WR1 = "FFFFFFFF" Or WR1 = "00000000" Then
                        .DGV(1, K).Value = Nothing
                    Else
                        ' ComboBox14 collects the 1-based numbers of non-empty channels, and the
                        ' title selection at the end chooses from this list.
                        .ComboBox14.Items.Add(K + 1)


                        '判断表格里的频率值在本按钮索引所在的参数范围内

                        RxMHz = Val(WR1) / 100000

                        ' If the frequency is outside the current range, ComboBox1 is stepped from
                        ' index 0 upward. The loop ends early only if selecting an index moves
                        ' RXFQMin or RXFQMax to cover RxMHz; if no index does, the last one stays
                        ' selected.
                        If RXFQMin <= RxMHz And RxMHz <= RXFQMax Then
                        Else
                            For J As Integer = 0 To Com1Max - 1
                                .CB1index = J
                                .ComboBox1.SelectedIndex = J
                                If RXFQMin <= RxMHz And RxMHz <= RXFQMax Then

                                    Exit For
                                End If
                            Next
                        End If

                        ' In this branch the hex digits are read as a decimal number, so WR1
                        ' "43812500" becomes 43812500 / 100000 = 438.125.
                        .DGV(1, K).Value = Val(WR1) / 100000  '将屏幕频率输入到第一个输入框内
                    End If

                    If WR2 = "FFFFFFFF" Or WR2 = "00000000" Then
                        .DGV(3, K).Value = Nothing
                    Else
                        .DGV(3, K).Value = Val(WR2) / 100000  '将屏幕频率输入到第二个输入框内
                    End If
                Else
                    '以下信道为窄带信道

                    If WR1 = "FFFFFFFF" Or WR1 = "00000000" Then
                        A.DGV(1, K).Value = Nothing
                    Else
                        A.ComboBox14.Items.Add(K + 1)
                        Try
                            ' In this branch the digits are parsed as hexadecimal instead. If the
                            ' conversion throws, the cell is blanked, bytes 8 to 11 of REG1 are
                            ' set to 255, and the rest of the row is skipped.
                            .DGV(1, K).Value = CInt("&H" + WR1) / 100000
                        Catch ex As Exception
                            A.DGV(1, K).Value = ""
                            ReadData(REG1, 11) = 255  '将频率值定义为空
                            ReadData(REG1, 8) = 255
                            ReadData(REG1, 9) = 255
                            ReadData(REG1, 10) = 255
                            Continue For
                        End Try
                    End If

                    ' Column 3 is given the same value as column 1.
                    .DGV(3, K).Value = .DGV(1, K).Value '第二个对于此时的发送频率

                End If
                ' An empty channel skips every column after this point and stays editable.
                If .DGV(1, K).Value = Nothing Then
                    Continue For
                End If
                If DATATEMP Then
                    ' The two tone columns come from bytes 4–5 and 6–7 of the second register.
                    .DGV(2, K).Value = CTCss(REG2, 4)
                    .DGV(4, K).Value = CTCss(REG2, 6)
                Else
                    .DGV(2, K).Value = LangStr(1429)
                    .DGV(4, K).Value = LangStr(1429)
                End If

                ' DATATEMP now holds the whole flag byte, not just bit D1.
                DATATEMP = ReadData(REG2, 8)

                ' Each bit selects item 0 or item 1. For example, a byte of 20 (bits 4 and 2 set)
                ' gives item 1 for power and bandwidth and item 0 for the other columns.
                .DGV(5, K).Value = .Column5.Items(((DATATEMP And 16) \ 16)) '发射功率
                .DGV(6, K).Value = .Column6.Items(((DATATEMP And 4) \ 4))  '信道带宽
                .DGV(7, K).Value = .Column7.Items(((DATATEMP And 8) \ 8)) '扫描
                .DGV(8, K).Value = .Column8.Items(((DATATEMP And 1) \ 1)) 'DCS串码

                .DGV(9, K).Value = .Column9.Items((DATATEMP And 32) \ 32) 'TOT
                .DGV(10, K).Value = .Column10.Items(((DATATEMP And 64) \ 64)) 'REV
                .DGV(11, K).Value = .Column11.Items(((DATATEMP And 128) \ 128))
                ' Only filled channels reach this point, so only those get their frequency,
                ' bandwidth and scan cells locked and greyed.
                .DGV(1, K).ReadOnly = True   '不能修改频率了
                .DGV.Rows(K).Cells(1).Style.BackColor = Color.Gray '颜色变暗
                .DGV(3, K).ReadOnly = True   '不能修改频率了
                .DGV.Rows(K).Cells(3).Style.BackColor = Color.Gray '颜色变暗
                .DGV(6, K).ReadOnly = True
                .DGV.Rows(K).Cells(6).Style.BackColor = Color.Gray '颜色变暗
                .DGV(7, K).ReadOnly = True
                .DGV.Rows(K).Cells(7).Style.BackColor = Color.Gray '颜色变暗

            Next
        End With

        ReadBeginL = False
        With A
            ' Each mask leaves a nonzero value when its bit is set, and a nonzero value converts
            ' to Checked = True.
            .CheckBox1.Checked = (ReadData(125, 4) And 2) '背光强制常开   
            .CheckBox2.Checked = (ReadData(125, 4) And 1) '发射锁定关闭
            .CheckBox3.Checked = (ReadData(125, 4) And 8) '音频频响控制 
            .CheckBox4.Checked = (ReadData(125, 4) And 16) '音频反转控制　
            .CheckBox6.Checked = (ReadData(125, 4) And 32) '语音开关控制 

            ' ReadDataCheckB writes 0 back if the byte exceeds the limit. For example, 12 against
            ' a limit of 9 gives index 0.
            .ComboBox2.SelectedIndex = ReadDataCheckB(125, 5, 9) '开机信道和标题
            .ComboBox3.SelectedIndex = ReadDataCheckB(125, 7, 10)  '信号指示灯
            ' If the bit selects an index the combo cannot take, index 0 is used and bit D2 is
            ' cleared in the image to match.
            Try
                .ComboBox8.SelectedIndex = (ReadData(125, 4) And 4) \ 4  '强制双守select
            Catch ex As Exception
                .ComboBox8.SelectedIndex = 0
                ReadData(125, 4) = ReadData(125, 4) And 251  '清除D2位，后变为单守，999这个时候就定为999 
            End Try

            .ComboBox4.SelectedIndex = ReadDataCheckB(125, 8, 9) '预约信道
            .ComboBox5.SelectedIndex = ReadDataCheckB(125, 11, 5) '按键声音
            Try
                .ComboBox7.SelectedIndex = (ReadData(125, 4) And 64) \ 64  'TOT select
            Catch ex As Exception
                .ComboBox7.SelectedIndex = 0
                ReadData(125, 4) = ReadData(125, 4) And 191

            End Try
            Try
                .ComboBox15.SelectedIndex = (ReadData(125, 4) And 128) \ 128 'AM select
            Catch ex As Exception
                .ComboBox15.SelectedIndex = 0
                ReadData(125, 4) = ReadData(125, 4) And 127

            End Try


            Dim TitleByte As Byte = ReadData(125, 10) '标题
            ' A title byte above 15 is stored as 255 and the first entry, if any, is chosen.
            ' Otherwise the byte is 0-based, so 4 selects item "5". If no item matches, the
            ' selection is left unchanged.
            If TitleByte > 15 Then
                ReadData(125, 10) = 255
                .ComboBox14.SelectedIndex = If(.ComboBox14.Items.Count > 0, 0, -1)
            Else


                For K As Integer = 0 To .ComboBox14.Items.Count - 1
                    If Val(.ComboBox14.Items(K)) = ReadData(125, 10) + 1 Then .ComboBox14.SelectedIndex = K : Exit For
                Next

            End If

        End With
        Forminit = False  '结束初始化各项参数
    End Sub
    ''' <summary>
    ''' Joins the NUMtoHEX text of bytes P+3, P+2, P+1 and P in that order, so the highest byte
    ''' comes first. If each byte gives two digits, bytes 00, 25, 81, 43 give "43812500". Any
    ''' exception returns an empty string.
    ''' </summary>
    Public Function FreqSS(ByVal L As Integer, ByVal P As Integer) As String
        FreqSS = ""
        Try
            FreqSS = NUMtoHEX(ReadData(L, P + 3)) + NUMtoHEX(ReadData(L, P + 2)) + NUMtoHEX(ReadData(L, P + 1)) + NUMtoHEX(ReadData(L, P))
        Catch ex As Exception

        End Try
    End Function
    ''' <summary>
    ''' Reads byte P+1 and then byte P as hex text and classifies the value by its first digit. "F"
    ''' means off, with the text chosen by LangFlag rather than LangStr. "8023" becomes "D023N" and
    ''' "C023" becomes "D023I". Otherwise the text is read as decimal tenths, so "0885" becomes
    ''' "88.5".
    ''' </summary>
    Public Function CTCss(ByVal L As Integer, ByVal P As Integer) As String
        Dim T As String
        T = NUMtoHEX(ReadData(L, P + 1)) & NUMtoHEX(ReadData(L, P))
        Select Case Left(T, 1)
            Case "F"
                If LangFlag = True Then T = "关闭" Else T = "OFF"
            Case "8"
                T = "D" & Mid(T, 2, 3) & "N"
            Case "C"
                T = "D" & Mid(T, 2, 3) & "I"
            Case Else
                T = Format(Val(T) / 10, "0.0")
        End Select
        Return T
    End Function
    ''' <summary>
    ''' Checks the byte against MX, writes 0 back into ReadData if it is larger, and returns the
    ''' resulting value.
    ''' </summary>
    Public Function ReadDataCheckB(ByVal L As Integer, ByVal P As Integer, ByVal MX As Byte) As Byte
        If ReadData(L, P) > MX Then
            ReadData(L, P) = 0
        End If
        Return ReadData(L, P)
    End Function
End Module
