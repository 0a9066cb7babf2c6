' The port dialog: lists the machine's serial ports; OK puts the chosen one into A.COMStatus.
Public Class AFcom
    Inherits Form
    ''' <summary>
    ''' Get_PortName fills this with the sorted port names each time the dialog becomes visible.
    ''' </summary>
    Friend ListBox1 As New ListBox With {.Dock = DockStyle.Fill}
    Friend LBcomlist As New Label With {.Dock = DockStyle.Top}
    Friend WithEvents BNok, BNrefind, BNcancel As New Button

    Public Sub New()
        Size = New Size(320, 300)
        ' The Fill list goes in first, so the docked label and the bottom button row take their
        ' edges before it.
        Controls.AddRange({ListBox1, LBcomlist, ButtonRow(BNok, BNrefind, BNcancel)})
    End Sub
    ''' <summary>
    ''' This also runs on BNrefind's click; the Visible test skips the refresh while the dialog is
    ''' being hidden.
    ''' </summary>
    Private Sub AFcom_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged, BNrefind.Click
        If Visible Then Get_PortName()
    End Sub
    Private Sub BNok_Click(sender As Object, e As EventArgs) Handles BNok.Click
        ' With nothing selected, COMStatus keeps its text and the dialog just closes.
        If ListBox1.SelectedIndex >= 0 Then A.COMStatus.Text = ListBox1.SelectedItem
        Close()
    End Sub
    Private Sub BNcancel_Click(sender As Object, e As EventArgs) Handles BNcancel.Click
        Close()
    End Sub
End Class
' Reads from or writes to the radio: Button1 starts, PG shows the progress.
Public Class AFRW
    Inherits Form
    Friend WithEvents Button1, Button2 As New Button
    Friend PG As New ProgressBar With {.Dock = DockStyle.Top}
    ' True reads from the radio, False writes to it.
    Public RW As Boolean

    Public Sub New()
        Size = New Size(360, 130)
        Controls.AddRange({PG, ButtonRow(Button1, Button2)})
    End Sub
    ''' <summary>
    ''' RW and the title are set before ShowDialog because Button1_Click reads RW, and PG starts at
    ''' 0 for each run.
    ''' </summary>
    Public Sub Open(ByVal Read As Boolean, ByVal Title As String)
        RW = Read
        Text = Title
        PG.Value = 0
        ShowDialog()
    End Sub
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        ' Button1 is disabled so the transfer cannot be started again while it runs.
        Button1.Enabled = False
        Read_Comport(RW)
    End Sub
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Close()
    End Sub
End Class
' Chooses the language: Button1 sets LSid and LangFlag and re-texts every form.
Public Class AFLang
    Inherits Form
    Friend Label1 As New Label With {.Dock = DockStyle.Top}
    Friend RadioButton1 As New RadioButton With {.Text = "中文"}, RadioButton2 As New RadioButton With {.Text = "English"}
    Friend WithEvents Button1, Button2 As New Button

    Public Sub New()
        Size = New Size(300, 160)
        Controls.AddRange({ButtonRow(RadioButton1, RadioButton2), Label1, ButtonRow(Button1, Button2)})
        ' Controls(0) is the radio-button row; Fill lets it take the space between Label1 at the
        ' top and the buttons at the bottom.
        Controls(0).Dock = DockStyle.Fill
    End Sub
    Private Sub AFLang_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
        ' Each time the dialog opens it shows the current choice: LSid 0 checks the first button,
        ' 1 the second.
        RadioButton1.Checked = LSid = 0
        RadioButton2.Checked = LSid = 1
    End Sub
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        LSid = If(RadioButton2.Checked, 1, 0)
        ' LangFlag is True for LSid 0 and False for 1, and it is set before LangChanged re-texts
        ' the forms.
        LangFlag = LSid = 0
        LangChanged()
        Close()
    End Sub
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Close()
    End Sub
End Class
' The program's name and version.
Public Class AFabout
    Inherits Form
    Private OK As New Button With {.DialogResult = DialogResult.OK}

    Public Sub New()
        Size = New Size(300, 140)
        Controls.AddRange({New Label With {.Text = ProgName & " " & My.Application.Info.Version.ToString(), .Dock = DockStyle.Fill,
            .TextAlign = ContentAlignment.MiddleCenter}, ButtonRow(OK)})
        AcceptButton = OK
    End Sub
    Private Sub AFabout_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
        ' The text is set on each showing, so the button follows a language change.
        OK.Text = LangStr(1001)
    End Sub
End Class
Module AFlayout
    ' A row of controls along the bottom of a dialog.
    Public Function ButtonRow(ParamArray C() As Control) As FlowLayoutPanel
        ' AutoSize lets the row take the height of its controls along the bottom edge.
        Dim P As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .AutoSize = True}
        P.Controls.AddRange(C)
        Return P
    End Function
End Module
