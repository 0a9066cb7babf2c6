''' <summary>
''' Carries out a full read or write over the serial port. It first tries the port named in
''' COMStatus and handshakes with Connect1; if that handshake fails, it works through the names
''' listed in AFcom.ListBox1, skipping COM1, until one answers. A successful handshake leads to
''' SendStart1 and the password check, and only then does data move for registers 5 to 130, either
''' by WriteData or by ReadFQData followed by ReadToLoad. Every exit path re-enables and focuses
''' AFRW.Button1.
''' </summary>
Module H_读写频
    ''' <summary>
    ''' True reads into the form; False writes.
    ''' </summary>
    Public Sub Read_Comport(ByVal RorW As Boolean) '1读2写
        Dim Started As Boolean
        Started = False
        ' If the saved port will not open, the AFcom dialog is shown and the routine stops without
        ' scanning other ports.
        If Not A.COMStatus.Text = Nothing Then
            A.SerialPort1.PortName = A.COMStatus.Text
            If Not COMopen(True) Then
                AFcom.ShowDialog()       '不能通过预设串口打开串口，那么就按照老办法搜索串口
                AFRW.Button1.Enabled = True
                AFRW.Button1.Focus()
                Exit Sub
            Else
                TnowRW = My.Computer.Clock.TickCount
                If Connect1() Then GoTo Handshaken
            End If
        End If
        ' The port list is read from AFcom.ListBox1 after this call.
        Get_PortName()

        Dim PortIndex As Integer = 0
        ' The loop runs over a copy of the list. PortIndex tracks the matching ListBox1 index and
        ' also advances for COM1.
        Dim PortNames(AFcom.ListBox1.Items.Count - 1) As String
        For K As Integer = 0 To AFcom.ListBox1.Items.Count - 1
            PortNames(K) = AFcom.ListBox1.Items(K)
        Next

        For Each n In PortNames

            If A.SerialPort1.IsOpen Then A.SerialPort1.Close()

            If Not n = "COM1" Then
                AFcom.ListBox1.SelectedIndex = PortIndex
                A.COMStatus.Text = n
                A.SerialPort1.PortName = n
                ' SaveComport takes the text after "COM", so "COM12" stores "12".
                If n.Length > 3 Then SaveComport = Mid(n, 4, n.Length - 3)
                UART_Init()
                If Not COMopen(True) Then

                    AFcom.ShowDialog()       '不能通过预设串口打开串口，那么就按照老办法搜索串口
                    AFRW.Button1.Enabled = True
                    AFRW.Button1.Focus()
                    Exit Sub
                Else
                    TnowRW = My.Computer.Clock.TickCount
                    If Connect1() Then GoTo Handshaken

                End If

            End If

            PortIndex = PortIndex + 1  '自增
        Next n
        ' No port answered the handshake. Started is still False, so ERR_RW reports a handshake
        ' failure.
        If Not Runcode Then GoTo ERR_RW
Handshaken:
        Started = SendStart1()     '握手成功就发送0x53
        If Not Started Then GoTo ERR_RW
        ' On a password mismatch, message 1422 is shown, the port is closed and no data is read or
        ' written.
        If Not PassWordFlag Then
            MsgBox(LangStr(1422), MsgBoxStyle.OkOnly)
            AFRW.Close()
            A.SerialPort1.Close()
            AFRW.Button1.Enabled = True    '打开写频读频就诶按钮
            AFRW.Button1.Focus()
            Exit Sub
        End If
        Try
            Select Case RorW
                Case False
                    If WriteData(5, 130) Then
                        FormMsgBox(ProgName, 2, LangStr(1420), 300, 160) '"写频成功，请重新上电使用！"
                        If MIMACLEAR Then
                            A.TextBox1.Text = ""
                            A.TextBox2.Text = ""
                        End If

                    Else
                        FormMsgBox(ProgName, 2, LangStr(1421), 300, 160) ' "写频失败！")
                    End If
                    AFRW.Close()
                Case True
                    If ReadFQData(5, 130) Then
                        ' Only registers 5 to 38 and 121 to 130 are copied from CopyReadData.
                        ' Registers 39 to 120 keep whatever ReadData already held.
                        For K As Integer = 5 To 130
                            If K > 38 And K < 121 Then

                            Else
                                For kk As Integer = 0 To 11
                                    ReadData(K, kk) = CopyReadData(K, kk)
                                Next
                            End If

                        Next
                        FormMsgBox(ProgName, 2, LangStr(1418), 300, 160) '"读频成功！")
                        ' This runs after the copy, so the form shows the copied values.
                        ReadToLoad()
                        AFRW.Close()
                    Else
                        FormMsgBox(ProgName, 2, LangStr(1419), 300, 160) '"读频失败！")

                        AFRW.Close()
                    End If
            End Select
            AFRW.Button1.Enabled = True    '打开写频读频就诶按钮
            AFRW.Button1.Focus()
            A.SerialPort1.Close()

            ' MsgKey is read as left after the message box: 1 or 8 closes AFRW, and 2 resets its
            ' progress bar.
            Select Case MsgKey
                Case 1, 8 : AFRW.Close()
                Case 2 : AFRW.PG.Value = 0
            End Select
        Catch ex As Exception
            ' The message key follows the direction: 1419 for a read and 1421 for a write.
            FormMsgBox(ProgName, 2, LangStr(If(RorW, 1419, 1421)), 300, 160) '"读频失败！" or "写频失败！"
            GoTo ERR_RW
        End Try
        Exit Sub
ERR_RW:
        ' A failed handshake is reported here; after a failed transfer the Catch has reported it.
        ' Either way the port is let go and the button enabled again.
        If Not Started Then FormMsgBox(ProgName, 2, LangStr(1417), 300, 160) '握手失败
        AFRW.Button1.Enabled = True
        AFRW.Button1.Focus()
        A.SerialPort1.Close()
        Exit Sub

    End Sub


End Module
