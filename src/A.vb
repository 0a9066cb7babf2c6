' The main window: the 16-channel grid, the option controls, menus, toolbar and port status.
Public Class A
    Inherits Form
    ''' <summary>
    ''' WithEvents lets the Handles clauses below attach to these items; with As New, each name in
    ''' the list gets its own instance.
    ''' </summary>
    Friend WithEvents FileMenu, EditMenu, ReadMenu, WriteMenu, SetMenu, ComportMenu, LanguageMenu, AboutMenu,
        NewToolStripMenuItem, OpenToolStripMenuItem, SaveToolStripMenuItem, PrintToolStripMenuItem,
        PrintPreviewToolStripMenuItem, PrintSetupToolStripMenuItem, ExitToolStripMenuItem As New ToolStripMenuItem
    Friend WithEvents NewToolStripButton, OpenToolStripButton, SaveToolStripButton, ToolStripButton2, ToolStripButton1,
        PrintToolStripButton, PrintPreviewToolStripButton, HelpToolStripButton As New ToolStripButton
    Friend COMStatus As New ToolStripStatusLabel
    Friend SerialPort1 As New SerialPort
    ''' <summary>
    ''' Users cannot add rows, so the grid keeps exactly the CHMax rows made in the constructor. Row
    ''' K stays channel K+1, which LoadToWrite relies on when it walks rows 0 to CHMax-1.
    ''' </summary>
    Friend WithEvents DGV As New DataGridView With {.Dock = DockStyle.Fill, .AllowUserToAddRows = False,
        .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill}
    Friend WithEvents ComboBox1, CTCDCS As New ComboBox
    Friend ComboBox2, ComboBox3, ComboBox4, ComboBox5, ComboBox7, ComboBox8, ComboBox14, ComboBox15 As New ComboBox
    Friend Column5, Column6, Column7, Column8, Column9, Column10, Column11 As New DataGridViewComboBoxColumn
    Friend CheckBox1, CheckBox2, CheckBox3, CheckBox4, CheckBox5, CheckBox6 As New CheckBox With {.AutoSize = True}
    Friend Label1, Label2, Label3, Label4, Label5, Label6, Label7, Label8, Label9, Label10, Label11, Label12,
        Label13, Label14, Label15, Label16, Label17, Label18 As New Label With {.AutoSize = True, .Anchor = AnchorStyles.Left}
    Friend TextBox1, TextBox2 As New TextBox
    Friend GroupBox1 As New GroupBox With {.Dock = DockStyle.Right, .Width = 340}
    Public CB1index As Integer

    Public Sub New()
        Dim MS As New MenuStrip, TS As New ToolStrip, SS As New StatusStrip
        Dim T As New TableLayoutPanel With {.Dock = DockStyle.Top, .AutoSize = True, .ColumnCount = 2}
        Text = ProgName
        Size = New Size(1180, 640)
        FileMenu.DropDownItems.AddRange({NewToolStripMenuItem, OpenToolStripMenuItem, SaveToolStripMenuItem, PrintToolStripMenuItem,
            PrintPreviewToolStripMenuItem, PrintSetupToolStripMenuItem, ExitToolStripMenuItem})
        MS.Items.AddRange({FileMenu, EditMenu, ReadMenu, WriteMenu, SetMenu, ComportMenu, LanguageMenu, AboutMenu})
        TS.Items.AddRange({NewToolStripButton, OpenToolStripButton, SaveToolStripButton, ToolStripButton2, ToolStripButton1,
            PrintToolStripButton, PrintPreviewToolStripButton, HelpToolStripButton})
        SS.Items.Add(COMStatus)
        ' Receive bands in MHz, read back by ComboBox1_SelectedIndexChanged.
        ComboBox1.Items.AddRange({"136-174", "400-480"})
        ' LoadToWrite stores SelectedIndex rather than the text: picking "4" here gives index 3,
        ' so ReadData(125, 5) = 3.
        Nums(ComboBox2, 1, 10)
        ' The leading empty entry shifts every number up one index, so "" is 0 and "10" is 10, and
        ' that index goes straight into ReadData(125, 7). ComboBox4 works the same way, with
        ' indices 0 to 9.
        ComboBox3.Items.Add("")
        Nums(ComboBox3, 1, 10)
        ComboBox4.Items.Add("")
        Nums(ComboBox4, 1, 9)
        Nums(ComboBox5, 0, 5)
        ' With two entries each, SelectedIndex is 0 or 1. LoadToWrite turns it into one bit of
        ' ReadData(125, 4): times 4 for ComboBox8, 64 for ComboBox7 and 128 for ComboBox15.
        For Each C In {ComboBox7, ComboBox8, ComboBox15} : C.Items.AddRange({"", ""}) : Next
        For Each C In {ComboBox1, ComboBox2, ComboBox3, ComboBox4, ComboBox5, ComboBox7, ComboBox8, ComboBox14, ComboBox15, CTCDCS}
            C.DropDownStyle = ComboBoxStyle.DropDownList
            ' ComboBox14 and CTCDCS are still empty here, so they stay at -1, which LoadToWrite
            ' checks for on ComboBox14. Setting ComboBox1 to 0 already raises its
            ' SelectedIndexChanged, so RXFQMin and RXFQMax start at 136 and 174.
            If C.Items.Count > 0 Then C.SelectedIndex = 0
        Next
        ' The two-column panel places these in pairs, label on the left and its control on the
        ' right, so this order fixes which label stands beside which control.
        T.Controls.AddRange({Label1, ComboBox1, Label2, ComboBox2, Label3, ComboBox3, Label4, ComboBox4, Label5, ComboBox5,
            Label6, ComboBox7, Label7, ComboBox8, Label8, ComboBox14, Label9, ComboBox15, Label16, CTCDCS, Label17, TextBox1,
            Label11, TextBox2, Label12, CheckBox1, Label13, CheckBox2, Label14, CheckBox3, Label15, CheckBox4,
            Label10, CheckBox5, Label18, CheckBox6})
        GroupBox1.Controls.Add(T)
        ' These are plain text columns 0 to 4: the channel number, then frequency, tone,
        ' frequency, tone, as LoadToWrite reads them.
        For K As Integer = 0 To 4 : DGV.Columns.Add("Column" & K, "") : Next
        DGV.Columns.AddRange({Column5, Column6, Column7, Column8, Column9, Column10, Column11})
        DGV.Columns(0).ReadOnly = True
        DGV.Rows.Add(CHMax)
        For K As Integer = 0 To CHMax - 1 : DGV(0, K).Value = K + 1 : Next
        ' Docking is laid out from the last-added control back. The strips and GroupBox1 take
        ' their edges first, and DGV, added first, fills what is left.
        Controls.AddRange({DGV, GroupBox1, TS, MS, SS})
        MainMenuStrip = MS
    End Sub
    Private Sub Nums(ByVal C As ComboBox, ByVal First As Integer, ByVal Last As Integer)
        For I As Integer = First To Last : C.Items.Add(CStr(I)) : Next
    End Sub
    ''' <summary>
    ''' ProgInit fills the LS text table from Lang.txt, so it has to run before LangChanged puts
    ''' those texts on the forms.
    ''' </summary>
    Private Sub A_Load(sender As Object, e As EventArgs) Handles Me.Load
        ProgInit()
        LangChanged()
    End Sub
    Private Sub ComboBox1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBox1.SelectedIndexChanged
        ' "400-480" splits into "400" and "480", which Val turns into the band limits 400 and 480.
        Dim B() As String = Split(ComboBox1.SelectedItem, "-")
        CB1index = ComboBox1.SelectedIndex
        RXFQMin = Val(B(0))
        RXFQMax = Val(B(1))
    End Sub
    ' The tone picker: the chosen tone goes into the current editable tone cell.
    Private Sub CTCDCS_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CTCDCS.SelectedIndexChanged
        Dim C As DataGridViewCell = DGV.CurrentCell
        If CTCDCS.SelectedIndex < 0 Or C Is Nothing Then Exit Sub
        ' Only the tone columns 2 and 4 take the pick. With the current cell at column 2, row 0,
        ' choosing "D047N" writes "D047N" into that cell; read-only cells are left unchanged.
        If (C.ColumnIndex = 2 Or C.ColumnIndex = 4) And Not C.ReadOnly Then C.Value = CTCDCS.SelectedItem
    End Sub
    ''' <summary>
    ''' The menu and toolbar button 2 both open the transfer dialog in read mode, and the ShowDialog
    ''' inside Open blocks until the dialog closes.
    ''' </summary>
    Private Sub ReadMenu_Click(sender As Object, e As EventArgs) Handles ReadMenu.Click, ToolStripButton2.Click
        AFRW.Open(True, LangStr(1110))
    End Sub
    Private Sub WriteMenu_Click(sender As Object, e As EventArgs) Handles WriteMenu.Click, ToolStripButton1.Click
        AFRW.Open(False, LangStr(1111))
    End Sub
    Private Sub ComportMenu_Click(sender As Object, e As EventArgs) Handles ComportMenu.Click
        AFcom.ShowDialog()
    End Sub
    Private Sub LanguageMenu_Click(sender As Object, e As EventArgs) Handles LanguageMenu.Click
        AFLang.ShowDialog()
    End Sub
    Private Sub AboutMenu_Click(sender As Object, e As EventArgs) Handles AboutMenu.Click
        AFabout.ShowDialog()
    End Sub
    Private Sub ExitToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ExitToolStripMenuItem.Click
        Close()
    End Sub
End Class
