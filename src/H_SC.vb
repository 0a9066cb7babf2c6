' The serial link: the commands and last reply of the radio's protocol.
Module SC
    Public TX1(7) As Byte, TX2 As Byte() = {&H2}, TX6 As Byte() = {&H6}, TX5 As Byte() = {&H5}
    Public RR() As Byte = {}, RRss, Runss As String, TT1 As Integer
End Module
Module H_SC
    ''' <summary>
    ''' Sends TX(0..N-1) and waits in steps of Latency ms, at most Cycles steps, for RxLen bytes.
    ''' Runcode is True when all came and their hex text starts with Expect ("" takes any).
    ''' </summary>
    Public Function SCsend1(ByVal TX() As Byte, ByVal N As Integer, ByVal Latency As Integer, ByVal Cycles As Integer, ByVal RxLen As Integer, ByVal Expect As String) As Boolean
        With A.SerialPort1
            .DiscardInBuffer()
            .Write(TX, 0, N)
            For K As Integer = 1 To Cycles
                Threading.Thread.Sleep(Latency)
                If .BytesToRead >= RxLen Then Exit For
            Next
            SC.RR = New Byte(Math.Min(.BytesToRead, RxLen) - 1) {}
            If SC.RR.Length > 0 Then .Read(SC.RR, 0, SC.RR.Length)
        End With
        SC.TT1 = My.Computer.Clock.TickCount - TnowRW
        SC.RRss = HexOf(SC.RR)
        Runcode = SC.RR.Length = RxLen And SC.RRss.StartsWith(Expect)
        Return Runcode
    End Function
    ''' <summary>
    ''' The radio's line: 9600 baud, 8 data bits, no parity, 1 stop bit.
    ''' </summary>
    Public Sub UART_Init()
        With A.SerialPort1
            .BaudRate = 9600
            .DataBits = 8
            .Parity = Parity.None
            .StopBits = StopBits.One
        End With
    End Sub
    ''' <summary>
    ''' True opens A.SerialPort1 if closed and returns whether it is open; False closes it.
    ''' </summary>
    Public Function COMopen(ByVal OpenIt As Boolean) As Boolean
        Try
            If Not OpenIt Then
                A.SerialPort1.Close()
            ElseIf Not A.SerialPort1.IsOpen Then
                UART_Init()
                A.SerialPort1.Open()
            End If
        Catch ex As Exception
        End Try
        Return A.SerialPort1.IsOpen
    End Function
    Public Sub Get_PortName()
        Dim P() As String = SerialPort.GetPortNames()
        Array.Sort(P)
        AFcom.ListBox1.Items.Clear()
        AFcom.ListBox1.Items.AddRange(P)
    End Sub
    Public Function NUMtoHEX(ByVal B As Byte) As String
        Return Right("0" & Hex(B), 2)
    End Function
    Private Function HexOf(ByVal B() As Byte) As String
        Return String.Concat(B.Select(AddressOf NUMtoHEX))
    End Function
    ''' <summary>
    ''' One place of the radio's password: 0..9 is the digit, anything else (&HFF) unused.
    ''' </summary>
    Public Function MCodeREAD(ByVal B As Byte) As String
        Return If(B <= 9, CStr(B), " ")
    End Function
    ''' <summary>
    ''' The first Size bytes of a block command for row K: command, address high, address low, 8.
    ''' </summary>
    Private Function RowCmd(ByVal C As Byte, ByVal K As Integer, ByVal Size As Integer) As Byte()
        Dim TX(Size - 1) As Byte
        TX(0) = C : TX(1) = K * 8 \ 256 : TX(2) = K * 8 Mod 256 : TX(3) = 8
        Return TX
    End Function
    ''' <summary>
    ''' Reads rows First..Last into CopyReadData, the whole 12-byte reply a row.
    ''' </summary>
    Public Function ReadFQData(ByVal First As Integer, ByVal Last As Integer) As Boolean
        AFRW.PG.Maximum = Last - First + 1
        For K As Integer = First To Last
            If Not SCsend1(RowCmd(&H52, K, 4), 4, RWLatency, RWCycles, 12, HexOf(RowCmd(&H57, K, 4))) Then Return False
            For I As Integer = 0 To 11 : CopyReadData(K, I) = SC.RR(I) : Next
            AFRW.PG.Value = K - First + 1
        Next
        Return True
    End Function
    ''' <summary>
    ''' Puts the window back into ReadData, then writes bytes 4..11 of rows First..Last.
    ''' </summary>
    Public Function WriteData(ByVal First As Integer, ByVal Last As Integer) As Boolean
        LoadToWrite()
        AFRW.PG.Maximum = Last - First + 1
        For K As Integer = First To Last
            Dim TX() As Byte = RowCmd(&H57, K, 12)
            For I As Integer = 4 To 11 : TX(I) = ReadData(K, I) : Next
            If Not SCsend1(TX, 12, RWLatency, RWCycles, 1, "06") Then Return False
            AFRW.PG.Value = K - First + 1
        Next
        Return True
    End Function
End Module
