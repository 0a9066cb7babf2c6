' Drives the program's own forms on the one UI thread, as a user would; a Timer answers the modal
' boxes. Each radio test starts its own socat pair and radio stand-in. Prints "N passed, N failed".
Module Tests
    ''' <summary>
    ''' These are the program's default form instances, the same objects its own code reaches as A,
    ''' AFRW, AFcom and AFLang.
    ''' </summary>
    ReadOnly W As Analog1.My.MyProject.MyForms = Analog1.My.MyProject.Forms
    ''' <summary>
    ''' The program is pointed at Port through COMStatus; Far is the other end of the same socat
    ''' pair, where Radio.exe listens.
    ''' </summary>
    Const Port As String = "/dev/ttyUSB9", Far As String = "/tmp/analog1-test-tty"
    ''' <summary>
    ''' Radio.exe loads this memory image and rewrites it after each block written, so a test can
    ''' read back what the radio holds.
    ''' </summary>
    ReadOnly Img As String = IO.Path.GetTempPath() & "analog1-test.img"
    ''' <summary>
    ''' StopRadio kills the Procs. Faults and Boxes are cleared before each test, and Boxes collects
    ''' the texts of each message box answered.
    ''' </summary>
    Dim Procs As New List(Of Process), Faults As New List(Of String), Boxes As New List(Of String)
    ' What to do with each next program dialog that opens modally (with none left it is closed), and
    ' the modal forms being answered.
    Dim Answers As New Queue(Of Action(Of Form)), Seen As New List(Of Form)

    <STAThread> Sub Main()
        ' A WinForms Timer ticks on this thread whenever a message loop runs, including the loop
        ' inside each ShowDialog. Tick can therefore answer a dialog while the test code waits in
        ' ShowDialog.
        Dim T As New Timer With {.Interval = 100}, Passed, Failed As Integer
        AddHandler T.Tick, AddressOf Tick
        T.Start()
        W.A.Show()
        ' The tests run in this order on one shared window and shared globals, so each test sees
        ' what earlier ones left, such as grid values and LangFlag.
        For Each Test As Action In New Action() {AddressOf Language, AddressOf PortDialog, AddressOf NoRadio, AddressOf WrongPasswordRead,
                AddressOf Read, AddressOf Write, AddressOf WriteAfterLanguage, AddressOf WrongPasswordWrite, AddressOf Rules}
            Faults.Clear()
            Boxes.Clear()
            Try
                Test()
            Catch ex As Exception
                Faults.Add(ex.ToString())
            End Try
            ' StopRadio runs after every test, failed or not, so the next StartRadio finds no old
            ' links or processes.
            StopRadio()
            If Faults.Count = 0 Then Passed += 1 Else Failed += 1 : Console.WriteLine("FAIL " & Test.Method.Name & ": " & String.Join("; ", Faults))
        Next
        Console.WriteLine($"{Passed} passed, {Failed} failed")
        Environment.Exit(If(Failed = 0, 0, 1))
    End Sub
    Sub Expect(ByVal What As String, ByVal Ok As Boolean)
        If Not Ok Then Faults.Add(What)
    End Sub
    Sub Tick()
        For Each F As Form In Application.OpenForms.Cast(Of Form).ToArray()
            ' Seen keeps a form from being answered again on later ticks while its queued answer
            ' is still pending.
            If Not F.Visible Or Not F.Modal Or Seen.Contains(F) Then Continue For
            Seen.Add(F)
            ' Program dialogs get the next queued answer. A FormMsgBox box is a plain Form, whose
            ' type comes from the WinForms assembly, so it takes the else branch.
            If F.GetType().Assembly Is GetType(A).Assembly Then
                Dim Act As Action(Of Form) = If(Answers.Count > 0, Answers.Dequeue(), Sub(D) D.Close())
                ' BeginInvoke runs the answer after Tick returns. The answer may open further
                ' modal boxes, and those need later ticks of their own.
                F.BeginInvoke(Sub()
                                  Try
                                      Act(F)
                                  Catch ex As Exception
                                      ' The faulting dialog is closed so its ShowDialog returns
                                      ' and the test does not hang.
                                      Faults.Add(ex.Message)
                                      F.Close()
                                  End Try
                                  ' Removing the form lets the same default instance be answered
                                  ' again the next time it is shown.
                                  Seen.Remove(F)
                              End Sub)
            Else ' a message box: note its texts and press its OK
                Boxes.Add(F.GetType().Name & ":" & String.Join("|", F.Controls.Cast(Of Control).Select(Function(C) C.Text)))
                F.BeginInvoke(Sub()
                                  ' FormMsgBox sets an AcceptButton with DialogResult OK, so
                                  ' pressing it leaves MsgKey at 1.
                                  If F.AcceptButton Is Nothing Then F.Close() Else F.AcceptButton.PerformClick()
                                  Seen.Remove(F)
                              End Sub)
            End If
        Next
    End Sub
    Function Shown(ByVal Id As Integer) As Boolean
        ' This reports whether any box noted during this test contained the text LangStr gives for
        ' Id.
        Return Boxes.Any(Function(B) B.Contains(LangStr(Id)))
    End Function
    ' A socat pty pair, its near end linked as Port; with an image, the radio stand-in answers on
    ' the far end.
    Sub StartRadio(Optional ByVal Image() As Byte = Nothing, Optional ByVal Pass As String = "")
        Procs.Add(Process.Start("socat", $"pty,raw,echo=0,link={Port} pty,raw,echo=0,link={Far}"))
        Do Until IO.File.Exists(Port) And IO.File.Exists(Far) : Threading.Thread.Sleep(50) : Loop
        ' With no image nothing answers on the far end, which PortDialog and NoRadio rely on.
        If Image Is Nothing Then Exit Sub
        IO.File.WriteAllBytes(Img, Image)
        Dim P As New Process With {.StartInfo = New ProcessStartInfo("mono", $"""{AppDomain.CurrentDomain.BaseDirectory}Radio.exe"" {Far} {Img} {Pass}") With
            {.UseShellExecute = False, .RedirectStandardOutput = True}}
        P.Start()
        Procs.Add(P)
        P.StandardOutput.ReadLine() ' ready
        W.A.COMStatus.Text = Port
    End Sub
    Sub StopRadio()
        For Each P In Procs
            If Not P.HasExited Then P.Kill()
            P.WaitForExit()
        Next
        Procs.Clear()
        IO.File.Delete(Port)
        IO.File.Delete(Far)
    End Sub
    ' Read or write: the menu opens AFRW and its Button1 starts; AFRW is closed if left open.
    Sub RunRW(ByVal Menu As ToolStripMenuItem, ByVal Password As String)
        W.A.TextBox1.Text = Password
        ' The answer is queued before the click because the menu opens AFRW modally and the click
        ' returns only when it closes. Button1 runs the whole transfer before the answer goes on.
        Answers.Enqueue(Sub(F)
                            W.AFRW.Button1.PerformClick()
                            If F.Visible Then F.Close()
                        End Sub)
        Menu.PerformClick()
    End Sub
    Sub SwitchLanguage(ByVal English As Boolean)
        Answers.Enqueue(Sub(F)
                            W.AFLang.RadioButton2.Checked = English
                            W.AFLang.RadioButton1.Checked = Not English
                            W.AFLang.Button1.PerformClick()
                        End Sub)
        W.A.LanguageMenu.PerformClick()
    End Sub
    ' Rows 0..130 unwritten (&HFF) but for three channels and the options. Channel 1 (rows 7, 8)
    ' and 3 (11, 12) have byte 8 bit D1 set (decimal digits), channel 2 (9, 10) has it clear (hex).
    Function TestImage() As Byte()
        ' The image is 131 rows of 8 bytes, all &HFF, with row R at R × 8, the same way Radio.exe
        ' addresses a block.
        Dim M(131 * 8 - 1) As Byte
        For I As Integer = 0 To M.Length - 1 : M(I) = &HFF : Next
        Put(M, 7, &H0, &H25, &H61, &H43, &H0, &H0, &H85, &H43)
        Put(M, 8, &H85, &H8, &H23, &HC0, &H93, &H5A, &HA5, &H3C)
        Put(M, 9, &HB4, &HD, &HDE, &H0, &H11, &H22, &H33, &H44)
        Put(M, 10, &H11, &H22, &H33, &H44, &HC, &H55, &H66, &H77)
        Put(M, 11, &H0, &H0, &H85, &H43, &H0, &H0, &H85, &H43)
        Put(M, 12, &HFF, &HFF, &H54, &H87, &H2, &H0, &H0, &H0)
        Put(M, 125, &H53, &H3, &HFF, &HA, &H5, &HFF, &H2, &H4)
        Return M
    End Function
    Sub Put(ByVal M() As Byte, ByVal Row As Integer, ParamArray B() As Byte)
        B.CopyTo(M, Row * 8)
    End Sub
    ' Rows 5..38 and 121..130, the rows that a read loads and a write sends back.
    Function SameRows(ByVal X() As Byte, ByVal Y() As Byte) As Boolean
        ' Row R's bytes start at R × 8, so 5 × 8 with 34 rows covers rows 5 to 38, and 121 × 8
        ' with 10 rows covers rows 121 to 130.
        Return Enumerable.Range(5 * 8, 34 * 8).Concat(Enumerable.Range(121 * 8, 10 * 8)).All(Function(I) X(I) = Y(I))
    End Function

    Sub Language()
        W.A.DGV(2, 15).Value = LS(1414, 0)
        SwitchLanguage(True)
        Expect("English texts", W.A.ReadMenu.Text = "Read" And W.A.DGV.Columns(1).HeaderText = LS(1009, 1) And W.AFcom.BNok.Text = "OK")
        Expect("off tone cell translated", W.A.DGV(2, 15).Value = "OFF" And W.A.CTCDCS.Items(0) = "OFF" And Not LangFlag)
        Expect("column lists rebuilt", W.A.Column8.Items(1) = "OFF" And W.A.ComboBox8.Items(1) = LS(1403, 1))
        SwitchLanguage(False)
        Expect("back to Chinese", W.A.ReadMenu.Text = "读频" And W.A.DGV(2, 15).Value = "关闭" And LangFlag)
        W.A.DGV(2, 15).Value = Nothing
    End Sub
    Sub PortDialog()
        StartRadio()
        W.A.COMStatus.Text = ""
        Answers.Enqueue(Sub(F)
                            Dim Names() As String = IO.Ports.SerialPort.GetPortNames().OrderBy(Function(N) N, StringComparer.Ordinal).ToArray()
                            Expect("ports listed", W.AFcom.ListBox1.Items.Cast(Of String).SequenceEqual(Names) And Names.Contains(Port))
                            W.AFcom.ListBox1.SelectedItem = Port
                            W.AFcom.BNok.PerformClick()
                        End Sub)
        W.A.ComportMenu.PerformClick()
        Expect("chosen port", W.A.COMStatus.Text = Port)
    End Sub
    Sub NoRadio()
        StartRadio()
        W.A.COMStatus.Text = Port
        RunRW(W.A.ReadMenu, "")
        ' Nothing answers on the far end, so only the handshake-failure box (1417) may appear,
        ' never the read-done box (1418).
        Expect("handshake failure shown", Shown(1417) And Not Shown(1418))
        ' A listed port that is no serial port: the search shows the port dialog.
        Dim Asked As Boolean, Ask As EventHandler = Sub() Asked = Asked Or W.AFcom.Visible
        AddHandler W.AFcom.VisibleChanged, Ask
        ' An ordinary file named like a serial device is created and removed around the read.
        ' COMStatus is emptied so that a port has to be searched for.
        IO.File.WriteAllText("/dev/ttyUSB8", "")
        W.A.COMStatus.Text = ""
        RunRW(W.A.ReadMenu, "")
        IO.File.Delete("/dev/ttyUSB8")
        RemoveHandler W.AFcom.VisibleChanged, Ask
        Expect("port dialog for a port that won't open", Asked And W.AFRW.Button1.Enabled)
    End Sub
    Sub WrongPasswordRead()
        StartRadio(TestImage(), "12")
        RunRW(W.A.ReadMenu, "123")
        ' The radio's password is "12" but "123" is typed, so there should be one box and the
        ' first channel's frequency cell should stay empty.
        Expect("a box, no read", Boxes.Count = 1 And Not Shown(1418) And W.A.DGV(1, 0).Value Is Nothing)
        Expect("radio's password decoded", PassWord = "12")
    End Sub
    Sub Read()
        StartRadio(TestImage(), "12")
        RunRW(W.A.ReadMenu, "12")
        ' Reading a second time means the checks below also show that a repeated read does not add
        ' ComboBox14's title channels twice.
        RunRW(W.A.ReadMenu, "12")
        Expect("read done", Shown(1418))
        With W.A
            Expect("decimal channel", .DGV(1, 0).Value = 436.125 And .DGV(3, 0).Value = 438.5 And .DGV(2, 0).Value = "88.5" And
                .DGV(4, 0).Value = "D023I" And .DGV(2, 2).Value = LS(1414, 0) And .DGV(4, 2).Value = "D754N" And .DGV(1, 0).ReadOnly)
            Expect("decimal flags", .DGV(5, 0).Value = LS(1410, 0) And .DGV(6, 0).Value = LS(1411, 0) And .DGV(7, 0).Value = LS(1415, 0) And
                .DGV(8, 0).Value = LS(1414, 0) And .DGV(9, 0).Value = LS(1409, 0) And .DGV(11, 0).Value = LS(1414, 0))
            Expect("hex channel", .DGV(1, 1).Value = 145.525 And .DGV(3, 1).Value = 145.525 And .DGV(2, 1).Value = LS(1429, 0) And
                .DGV(6, 1).Value = LS(1412, 0) And .DGV(7, 1).Value = LS(1416, 0))
            Expect("band", .ComboBox1.SelectedIndex = 1 And RXFQMin = 400)
            Expect("options", .CheckBox1.Checked And .CheckBox2.Checked And Not .CheckBox3.Checked And .CheckBox4.Checked And
                Not .CheckBox6.Checked And .ComboBox7.SelectedIndex = 1 And .ComboBox8.SelectedIndex = 0 And .ComboBox15.SelectedIndex = 0 And
                .ComboBox2.SelectedIndex = 3 And .ComboBox3.SelectedIndex = 10 And .ComboBox4.SelectedIndex = 5 And .ComboBox5.SelectedIndex = 4)
            Expect("title channels once", .ComboBox14.Items.Count = 3 And .ComboBox14.Text = "3")
        End With
        ' The radio lost halfway through a read: the port is let go and Read can be pressed again.
        Dim Dialog As AFRW = W.AFRW, Link As Process = Procs(0)
        Dialog.PG.Value = 0
        Dim Unplug As New Threading.Thread(Sub()
                                                Do Until Dialog.PG.Value > 5 : Threading.Thread.Sleep(10) : Loop
                                                Link.Kill()
                                            End Sub)
        Unplug.Start()
        RunRW(W.A.ReadMenu, "12")
        Expect("port let go after a lost radio", Not W.A.SerialPort1.IsOpen And Dialog.Button1.Enabled)
        ' An erased radio: no channel and a title byte of &HFF.
        StopRadio()
        StartRadio(New Byte() {})
        RunRW(W.A.ReadMenu, "")
        Expect("erased radio loaded", Not Forminit And W.A.ComboBox14.Items.Count = 0 And W.A.DGV(1, 0).Value Is Nothing)
    End Sub
    Sub Write()
        Dim M() As Byte = TestImage()
        StartRadio(M, "12")
        RunRW(W.A.ReadMenu, "12")
        With W.A
            ' This goes through the tone picker: with the current cell on column 2, picking in
            ' CTCDCS fills that cell.
            .DGV.CurrentCell = .DGV(2, 0)
            .CTCDCS.SelectedItem = "D047N"
            Expect("tone picked", .DGV(2, 0).Value = "D047N")
            .DGV(4, 0).Value = "67.0"
            .DGV(2, 2).Value = "D754I"
            .DGV(4, 2).Value = LS(1414, 1)
            ' Items(0) is the clear-bit choice, since LoadToWrite sets the bit only for the
            ' Items(1) texts.
            .DGV(5, 0).Value = .Column5.Items(0)
            .CheckBox3.Checked = True
            .ComboBox5.SelectedIndex = 2
        End With
        RunRW(W.A.WriteMenu, "12")
        Expect("write done, password boxes emptied", Shown(1420) And W.A.TextBox1.Text = "")
        ' These are the expected rows after the write; every other byte of M stays as first
        ' written.
        Put(M, 8, &H47, &H80, &H70, &H6, &H83, &H5A, &HA5, &H3C)
        Put(M, 12, &H54, &HC7, &HFF, &HFF, &H2, &H0, &H0, &H0)
        Put(M, 125, &H5B, &H3, &HFF, &HA, &H5, &HFF, &H2, &H2)
        Expect("radio holds the changes", SameRows(M, IO.File.ReadAllBytes(Img)))
    End Sub
    Sub WriteAfterLanguage()
        StartRadio(TestImage(), "12")
        ' The read happens in Chinese and the write in English, with no edits. LoadToWrite and
        ' ToneToData accept the texts of both languages, so the image should come back unchanged.
        RunRW(W.A.ReadMenu, "12")
        SwitchLanguage(True)
        RunRW(W.A.WriteMenu, "12")
        Expect("written as read", Shown(1420))
        SwitchLanguage(False)
        Expect("bytes as read", SameRows(TestImage(), IO.File.ReadAllBytes(Img)))
    End Sub
    Sub WrongPasswordWrite()
        StartRadio(TestImage(), "12")
        RunRW(W.A.ReadMenu, "12")
        W.A.DGV(5, 0).Value = W.A.Column5.Items(0)
        RunRW(W.A.WriteMenu, "99")
        Expect("nothing written", Not Shown(1420) And IO.File.ReadAllBytes(Img).SequenceEqual(TestImage()))
    End Sub
    Sub Rules()
        ' Tone writes the low byte, then the high byte, into ReadData(8, 4) and (8, 5) and returns
        ' CTCss's text for them.
        Dim Tone As Func(Of Byte, Byte, String) = Function(Lo, Hi)
                                                      ReadData(8, 4) = Lo
                                                      ReadData(8, 5) = Hi
                                                      Return CTCss(8, 4)
                                                  End Function
        Expect("CTCss tenths, DnnnN, DnnnI", Tone(&H85, &H8) = "88.5" And Tone(&H23, &H80) = "D023N" And Tone(&H54, &HC7) = "D754I")
        Expect("CTCss off in Chinese", Tone(&HFF, &HFF) = "关闭")
        ' False selects the English texts, and it is set back to True afterwards so later code
        ' sees Chinese again.
        LangFlag = False
        Expect("CTCss off in English", Tone(&H0, &HF0) = "OFF")
        LangFlag = True
        ReadData(7, 4) = &H0 : ReadData(7, 5) = &H25 : ReadData(7, 6) = &H61 : ReadData(7, 7) = &H43
        Expect("FreqSS joins byte P+3 first", FreqSS(7, 4) = "43612500")
        ReadData(125, 8) = 12
        ' With a limit of 9, a 12 is set to 0 both in the result and in ReadData.
        Expect("ReadDataCheckB resets above MX", ReadDataCheckB(125, 8, 9) = 0 And ReadData(125, 8) = 0)
        ReadData(125, 8) = 9
        Expect("ReadDataCheckB keeps up to MX", ReadDataCheckB(125, 8, 9) = 9)
    End Sub
End Module
