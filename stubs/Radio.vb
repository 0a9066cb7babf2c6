' Stand-in for the radio (a device, not rebuilt): a console program that answers the radio's side
' of the serial protocol (9600 8N1) on a port, over a memory image file.
' Usage: mono Radio.exe PORT IMAGE [PASSWORD]
'   IMAGE: 8 bytes a block, each block at offset = its address; a missing or short file reads &HFF.
'   PASSWORD: up to 6 digits; unused places answer &HFF.
' Each written block is stored and the image saved at once. It prints "ready" once the port is open.
Module Radio
    ' The program-mode request it answers with &H06, and the 8 identity bytes (the first &H53).
    ReadOnly ProgMode As Byte() = {&H41, &H4E, &H41, &H4C, &H4F, &H47, &H31, &H0}
    ReadOnly Ident As Byte() = Text.Encoding.ASCII.GetBytes("STANDIN1")
    Dim Port As SerialPort, Mem(65535 + 8) As Byte, Used As Integer, Image As String

    Sub Main(ByVal Args() As String)
        Dim Pass() As Byte = {&HFF, &HFF, &HFF, &HFF, &HFF, &HFF}
        Image = Args(1)
        For I As Integer = 0 To Mem.Length - 1 : Mem(I) = &HFF : Next
        If IO.File.Exists(Image) Then
            Dim F() As Byte = IO.File.ReadAllBytes(Image)
            Used = Math.Min(F.Length, Mem.Length)
            Array.Copy(F, Mem, Used)
        End If
        If Args.Length > 2 Then
            For I As Integer = 0 To Math.Min(Args(2).Length, 6) - 1 : Pass(I) = Val(Args(2)(I)) : Next
        End If
        Port = New SerialPort(Args(0), 9600, Parity.None, 8, StopBits.One)
        Port.Open()
        Console.WriteLine("ready")
        Do
            Dim H() As Byte = Take(1)
            Select Case H(0)
                Case ProgMode(0)
                    If Take(7).SequenceEqual(ProgMode.Skip(1)) Then Send({&H6})
                Case &H2 : Send(Ident)
                Case &H6 : Send({&H6})
                Case &H5 : Send(Pass)
                Case &H52
                    H = Take(3)
                    Send(H.Take(2).Prepend(CByte(&H57)).Append(CByte(8)).Concat(Mem.Skip(H(0) * 256 + H(1)).Take(8)).ToArray())
                Case &H57
                    H = Take(11)
                    Dim Addr As Integer = H(0) * 256 + H(1)
                    Array.Copy(H, 3, Mem, Addr, 8)
                    Used = Math.Max(Used, Addr + 8)
                    IO.File.WriteAllBytes(Image, Mem.Take(Used).ToArray())
                    Send({&H6})
            End Select
        Loop
    End Sub
    Function Take(ByVal N As Integer) As Byte()
        Dim B(N - 1) As Byte, Got As Integer
        Do While Got < N
            Dim R As Integer = Port.Read(B, Got, N - Got)
            If R = 0 Then End
            Got += R
        Loop
        Return B
    End Function
    Sub Send(ByVal B() As Byte)
        Port.Write(B, 0, B.Length)
    End Sub
End Module
