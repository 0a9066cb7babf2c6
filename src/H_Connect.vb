''' <summary>
''' Copies bytes 0 to 7 of WriteBuf row 1 into SC.TX1 and sends them up to four times through
''' SCsend1, expecting "06" back and stopping once Runcode is True. Returns Runcode. A latency above
''' 400 is first reset to 20.
''' </summary>
Module H_Connect
    Public Function Connect1() As Boolean


        PassWordFlag = True
        If RWLatency > 400 Then RWLatency = 20
        For K As Integer = 0 To 7
            SC.TX1(K) = WriteBuf(1, K)

        Next
        For Z As Integer = 0 To 3
            If Not SCsend1(SC.TX1, 8, RWLatency, RWCycles, 1, "06") Then SC.Runss = "握手命令失败 <" & SC.RRss
            If Runcode Then Exit For

        Next Z

        Return Runcode
    End Function

End Module
