''' <summary>
''' Runs the exchange that follows the handshake: it sends SC.TX2 expecting "53", then SC.TX6
''' expecting "06", then SC.TX5 expecting six bytes with no fixed reply. The first failure records a
''' message in SC.Runss and jumps to the return. The reply bytes in SC.RR are turned into a string
''' through MCodeREAD and stored in PassWord. That string, or SuperKey, must match A.TextBox1 for
''' PassWordFlag to be set.
''' </summary>
Module H_SendStart
    Public Function SendStart1() As Boolean
        Dim Digits As String
        Try


            If Not SCsend1(SC.TX2, 1, RWLatency, RWCycles, 8, "53") Then
                SC.Runss = "02 返回失败" & SC.RRss & " ,[" & SC.TT1 & "]"
                GoTo ERR12
            End If
            If Not SCsend1(SC.TX6, 1, RWLatency, RWCycles, 1, "06") Then
                SC.Runss = "命令失败 " & SC.RRss
                GoTo ERR12
            End If


            If Not SCsend1(SC.TX5, 1, RWLatency, RWCycles, 6, "") Then
                SC.Runss = "05 返回失败 " & SC.RRss
                GoTo ERR12
            End If


            Digits = ""
            For K As Integer = 0 To UBound(SC.RR)
                ' Spaces are removed again after each byte is added, so the final string contains
                ' none.
                Digits = Replace(Digits & MCodeREAD(SC.RR(K)), " ", "")
            Next
            PassWord = Digits
            Select Case A.TextBox1.Text
                Case SuperKey
                    PassWordFlag = True
                Case Digits
                    PassWordFlag = True
                Case Else
                    PassWordFlag = False
            End Select

            Runcode = True

        Catch ex As Exception
            Runcode = False
        End Try
ERR12:
        Return Runcode

    End Function
End Module
