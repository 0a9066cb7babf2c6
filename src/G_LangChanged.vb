''' <summary>
''' Sets the visible text of the AFcom, AFabout, AFRW and AFLang forms and of A's menus, toolbar,
''' labels, grid and lists by looking up fixed keys through LangStr, so it must run again after LSid
''' changes. Grid cells in columns 2 and 4 are translated only when they hold one of two known
''' entries in either language. The grid's combo columns and the CTCDCS list are cleared and
''' refilled, while the combo boxes at the end are relabelled in place by index. Item order in the
''' refilled columns matters, because ReadToLoad picks items by position from flag bits.
''' </summary>
Module G_LangChanged
    ''' <summary>
    ''' Looks key K up in LS with the current LSid as the second index; the loop below passes 0 and
    ''' 1 explicitly so it can match stored text in either language.
    ''' </summary>
    Public Function LangStr(ByVal K As Integer) As String
        LangStr = LS(K, LSid)
    End Function
    Sub LangChanged()
        With AFcom
            .Text = LangStr(1211)
            .LBcomlist.Text = LangStr(1216)
            .BNok.Text = LangStr(1001)
            .BNrefind.Text = LangStr(1020)
            .BNcancel.Text = LangStr(1002)
        End With
        AFabout.Text = LangStr(1213)
        With AFRW
            .Button1.Text = LangStr(1001)
            .Button2.Text = LangStr(1002)
        End With
        With AFLang
            .Text = LangStr(1212)
            .Label1.Text = LangStr(1212)
            .Button1.Text = LangStr(1001)
            .Button2.Text = LangStr(1002)

        End With
        With A
            .FileMenu.Text = LangStr(1101)
            .NewToolStripMenuItem.Text = LangStr(1102)
            .OpenToolStripMenuItem.Text = LangStr(1103)
            .SaveToolStripMenuItem.Text = LangStr(1104)
            .PrintToolStripMenuItem.Text = LangStr(1105)
            .PrintPreviewToolStripMenuItem.Text = LangStr(1106)
            .PrintSetupToolStripMenuItem.Text = LangStr(1107)
            .ExitToolStripMenuItem.Text = LangStr(1108)
            .EditMenu.Text = LangStr(1109)
            .ReadMenu.Text = LangStr(1110)
            .WriteMenu.Text = LangStr(1111)
            .SetMenu.Text = LangStr(1112)
            .ComportMenu.Text = LangStr(1113)
            .LanguageMenu.Text = LangStr(1114)
            .AboutMenu.Text = LangStr(1115)


            .NewToolStripButton.Text = LangStr(1201)
            .OpenToolStripButton.Text = LangStr(1202)
            .SaveToolStripButton.Text = LangStr(1203)
            .ToolStripButton2.Text = LangStr(1204)
            .ToolStripButton1.Text = LangStr(1205)
            .PrintToolStripButton.Text = LangStr(1206)
            .PrintPreviewToolStripButton.Text = LangStr(1207)
            .HelpToolStripButton.Text = LangStr(1208)

            .GroupBox1.Text = LangStr(1301)
            .Label1.Text = LangStr(1302)
            .Label2.Text = LangStr(1303)
            .Label3.Text = LangStr(1304)
            .Label4.Text = LangStr(1305)
            .Label5.Text = LangStr(1306)
            .Label6.Text = LangStr(1307)
            .Label7.Text = LangStr(1308)
            .Label8.Text = LangStr(1309)
            .Label9.Text = LangStr(1310)
            .Label10.Text = LangStr(1311)

            .CheckBox1.Text = LangStr(1312)
            .CheckBox2.Text = LangStr(1313)
            .CheckBox3.Text = LangStr(1334)
            .CheckBox4.Text = LangStr(1335)
            .CheckBox5.Text = LangStr(1333)
            .CheckBox6.Text = LangStr(1330)

            ' The keys do not follow column order here: column 6 takes 1015 and column 7 takes
            ' 1014.
            .DGV.Columns(0).HeaderText = LangStr(1008)
            .DGV.Columns(1).HeaderText = LangStr(1009)
            .DGV.Columns(2).HeaderText = LangStr(1010)
            .DGV.Columns(3).HeaderText = LangStr(1011)
            .DGV.Columns(4).HeaderText = LangStr(1012)
            .DGV.Columns(5).HeaderText = LangStr(1013)
            .DGV.Columns(6).HeaderText = LangStr(1015)
            .DGV.Columns(7).HeaderText = LangStr(1014)
            .DGV.Columns(8).HeaderText = LangStr(1016)
            .DGV.Columns(9).HeaderText = LangStr(1017)
            .DGV.Columns(10).HeaderText = LangStr(1018)
            .DGV.Columns(11).HeaderText = LangStr(1019)

            ' Entry 0 is set to the current language's text for key 1414 before CTCIndexLoad
            ' rebuilds the CTCDCS list further down.
            CTCIndex(0) = LangStr(1414)
            ' Walks rows 0 to CHMax-1, so the grid must hold at least CHMax rows. Read-only cells
            ' are skipped.
            For K As Integer = 0 To CHMax - 1
                If .DGV(2, K).ReadOnly = False Then
                    Select Case .DGV(2, K).Value
                        ' Both language versions are matched, so a cell left over from the
                        ' previous language is carried over to the new one. Any other value, such
                        ' as a tone "88.5" or a code "D023N" from CTCss, falls to Case Else and is
                        ' kept.
                        Case LS(1414, 0), LS(1414, 1) '关闭

                            .DGV(2, K).Value = LangStr(1414)
                        Case LS(1429, 0), LS(1429, 1)

                            .DGV(2, K).Value = LangStr(1429)

                        Case Else
                    End Select
                End If
                If .DGV(4, K).ReadOnly = False Then
                    Select Case .DGV(4, K).Value
                        Case LS(1414, 0), LS(1414, 1) '关闭

                            .DGV(4, K).Value = LangStr(1414)
                        Case LS(1429, 0), LS(1429, 1)

                            .DGV(4, K).Value = LangStr(1429)
                        Case Else

                    End Select
                End If
            Next
            ' Index 0 must stay the flag-clear choice and index 1 the flag-set choice: ReadToLoad
            ' picks Items(0) or Items(1) from one bit of each channel's flag byte.
            .Column5.Items.Clear()
            .Column5.Items.Add(LangStr(1409))
            .Column5.Items.Add(LangStr(1410))

            .Column6.Items.Clear()
            .Column6.Items.Add(LangStr(1411))
            .Column6.Items.Add(LangStr(1412))

            .Column7.Items.Clear()
            .Column7.Items.Add(LangStr(1415))
            .Column7.Items.Add(LangStr(1416))

            .Column8.Items.Clear()
            .Column8.Items.Add(LangStr(1413))
            .Column8.Items.Add(LangStr(1414))

            .Column9.Items.Clear()
            .Column9.Items.Add(LangStr(1409))
            .Column9.Items.Add(LangStr(1410))

            .Column10.Items.Clear()
            .Column10.Items.Add(LangStr(1409))
            .Column10.Items.Add(LangStr(1410))

            .Column11.Items.Clear()
            .Column11.Items.Add(LangStr(1413))
            .Column11.Items.Add(LangStr(1414))

            .CTCDCS.Items.Clear()
            CTCIndexLoad()
            ' Adds entries 0 to 258, which is 259 items, so CTCIndex must hold at least that many
            ' after CTCIndexLoad.
            For I As Integer = 0 To 258
                .CTCDCS.Items.Add(CTCIndex(I))
            Next
            .Label15.Text = LangStr(1315)
            .Label12.Text = LangStr(1318)
            .Label11.Text = LangStr(1319)
            .Label14.Text = LangStr(1320)
            .Label13.Text = LangStr(1321)
            .Label16.Text = LangStr(1329)
            .Label17.Text = LangStr(1003)
            .Label18.Text = LangStr(1330)
        End With

        ' Items are replaced by index rather than cleared, so the current SelectedIndex survives.
        ' ReadToLoad sets these from bit values, so item 0 stands for a clear bit.
        With A.ComboBox8
            .Items(0) = LangStr(1401)
            .Items(1) = LangStr(1403)
        End With
        With A.ComboBox7
            .Items(0) = LangStr(1404)
            .Items(1) = LangStr(1405)
        End With

        ' Only item 0 is relabelled; any later items keep their existing text.
        With A.ComboBox3
            .Items(0) = LangStr(1414)
        End With

        With A.ComboBox4
            .Items(0) = LangStr(1414)
        End With
        With A.ComboBox15
            .Items(0) = LangStr(1414)
            .Items(1) = LangStr(1413)
        End With


    End Sub

End Module
