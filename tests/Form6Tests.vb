''' <summary>
''' The replace dialog as ReplaceModel opens it once the licence is had: SolidWorks running once,
''' Ckit.swApplication the stand-in application with the sample drawing open and active.
''' </summary>
Public Class Form6Tests
    Implements IDisposable

    Private ReadOnly app As New SldWorks()
    ''' <summary>
    ''' The process named SLDWORKS stays up for the whole test; Dispose kills it.
    ''' </summary>
    Private ReadOnly solidWorks As Diagnostics.Process
    ''' <summary>
    ''' The tests change this file with WritePrivateProfileString and read ReplacePath and Left back
    ''' from it, so it is the settings file the dialog reads and writes.
    ''' </summary>
    Private ReadOnly ini As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Setup.ini")

    Sub New()
        ' A program of its own named SLDWORKS stands for the running SolidWorks.
        Dim program As String = Path.Combine(Path.GetTempPath(), "SLDWORKS")
        ' Copying /bin/sleep only the first time reuses the program across tests; run with 600 it
        ' stays up ten minutes, longer than any test.
        If Not File.Exists(program) Then File.Copy("/bin/sleep", program)
        solidWorks = Diagnostics.Process.Start(program, "600")
        ' Spins in 10 ms steps until ProcessStop returns 1 for SLDWORKS; until then the
        ' constructor does not go on.
        While NorraVik.Process.ProcessStop("SLDWORKS") <> 1
            Threading.Thread.Sleep(10)
        End While
        ' Rewriting the file gives every test the same settings, position 50,50 and the
        ' all-instances box checked; tests needing others overwrite single keys afterwards.
        File.WriteAllText(ini, "[ReplaceModel]" & vbCrLf & "Left=50" & vbCrLf & "Top=50" & vbCrLf & "Instance=True" & vbCrLf)
        ' Set before opening, so Top.slddrw is open and active in the same application the dialog
        ' uses.
        Ckit.swApplication = app
        Open(app, "Top.slddrw")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' WaitForExit makes sure the process is gone before the next test's constructor polls for
        ' SLDWORKS.
        solidWorks.Kill()
        solidWorks.WaitForExit()
    End Sub

    ' Shows a new Form6 and runs script on it once it is up; returns the message boxes shown.
    Private Function Dialog(ByVal script As Action(Of Form6), ByVal ParamArray answers() As DialogResult) As List(Of String)
        ' The Shown handler runs the script once the form is up and then closes it, which ends
        ' ShowDialog; running ShowDialog under Answering gives the script's boxes the answers in
        ' order.
        Dim form As New Form6
        AddHandler form.Shown, Sub()
                                   script(form)
                                   form.Close()
                               End Sub
        Return Answering(Sub() form.ShowDialog(), answers)
    End Function

    ' A drawing of one's own: a part at the top and, in a sub-assembly, two more instances of it;
    ' and a part with two configurations.
    Private Function OpenOwnDrawing() As String
        ' Each file holds tab-separated lines: sheets, views with type, model and configuration,
        ' components with instance name, file and configuration, and part configurations. The
        ' dialog lists five rows: 0 Own.sldasm, 1 Bolt, 2 SubB.sldasm, 3 and 4 the two Bolts
        ' inside SubB.
        Dim folder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "NorraVikOwn")).FullName
        File.WriteAllText(Path.Combine(folder, "Own.slddrw"), "sheet" & vbTab & "Sheet1" & vbLf & "view" & vbTab & "View1" & vbTab & "swDrawingStandardView" & vbTab & "Own.sldasm" & vbTab & "Default")
        File.WriteAllText(Path.Combine(folder, "Own.sldasm"), "component" & vbTab & "Bolt-1" & vbTab & "Bolt.sldprt" & vbTab & "Default" & vbLf & "component" & vbTab & "SubB-1" & vbTab & "SubB.sldasm" & vbTab & "Default")
        File.WriteAllText(Path.Combine(folder, "SubB.sldasm"), "component" & vbTab & "Bolt-1" & vbTab & "Bolt.sldprt" & vbTab & "Default" & vbLf & "component" & vbTab & "Bolt-2" & vbTab & "Bolt.sldprt" & vbTab & "Default")
        File.WriteAllText(Path.Combine(folder, "Bolt.sldprt"), "configuration" & vbTab & "Default")
        File.WriteAllText(Path.Combine(folder, "Pin.sldprt"), "configuration" & vbTab & "Default" & vbLf & "configuration" & vbTab & "Long")
        Open(app, Path.Combine(folder, "Own.slddrw"))
        ' Pin.sldprt is in no assembly of the drawing; it is only chosen as a replacement, and its
        ' second configuration, Long, gives the configuration cell a real choice.
        Return Path.Combine(folder, "Pin.sldprt")
    End Function

    Private Shared Function Column(ByVal form As Form6, ByVal index As Integer) As String()
        ' Convert.ToString turns an empty cell's Nothing into "", which is why blank cells appear
        ' as "" in the expectations.
        Return form.DataGridView1.Rows.Cast(Of DataGridViewRow)().Select(Function(r) Convert.ToString(r.Cells(index).Value)).ToArray()
    End Function

    Private Shared Sub ClickRow(ByVal form As Form6, ByVal row As Integer)
        ' OnCellClick is protected, so it is invoked by reflection with column 0 and the row,
        ' raising CellClick as a mouse click on that row would.
        GetType(DataGridView).GetMethod("OnCellClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(form.DataGridView1, {New DataGridViewCellEventArgs(0, row)})
    End Sub

    ' Clicks the row, then Browse, choosing file in the host's file dialog.
    Private Sub Browse(ByVal form As Form6, ByVal row As Integer, ByVal file As String)
        ClickRow(form, row)
        ' Path.Combine returns its second argument when that is an absolute path, so file may be a
        ' sample name or a full path such as the Pin, ini or Gone files.
        app.AnswerOpenFile = Function(d)
                                 d.FileName = Path.Combine(Samples, file)
                                 Return DialogResult.OK
                             End Function
        ' Button1 is Browse; PerformClick opens the host's file dialog, which AnswerOpenFile
        ' answers at once.
        form.Button1.PerformClick()
    End Sub

    <Fact>
    Sub OpeningListsTheComponentsLogsThemAndTakesTheSettings()
        ' Overwriting Left and Instance before the dialog opens shows it takes position and the
        ' all-instances box from the ini: 120,50 and False are expected.
        Form6.WritePrivateProfileString("ReplaceModel", "Left", "120", ini)
        Form6.WritePrivateProfileString("ReplaceModel", "Instance", "False", ini)
        Dim names() As String = Nothing
        Dim shown As String = Nothing
        ' Assert.Empty checks that listing the components shows no message box.
        Dim log As String = Logged(Sub() Assert.Empty(Dialog(Sub(f)
                                                                 names = Column(f, 0)
                                                                 shown = f.Label2.Text & " " & f.Left & "," & f.Top & " " & f.CheckBox1.Checked
                                                             End Sub)))
        ' SubA's suppressed Bolt-1 gets no row, and Washer after it still does.
        Assert.Equal({"Top.sldasm", "   Bolt.sldprt", "   Bolt.sldprt", "   SubA.sldasm", "         Nut.sldprt", "         Washer.sldprt", "Plate.sldprt"}, names)
        Assert.Equal("Top.slddrw 120,50 False", shown)
        ' Each log line holds a marker, then name, configuration and full path separated by runs
        ' of spaces; BEFORE lines record the components as listed.
        Assert.Contains("[B E F O R E]                 Nut.sldprt        Default        " & Path.Combine(Samples, "Nut.sldprt"), log)
    End Sub

    <Fact>
    Sub ClickingARowEnablesBrowseAndIsLogged()
        Dim enabled As Boolean
        Dim log As String = Logged(Sub() Dialog(Sub(f)
                                                    ' Row 1 is the first Bolt under Top.sldasm; clicking
                                                    ' it enables Browse and logs a CLICK line with its
                                                    ' name.
                                                    ClickRow(f, 1)
                                                    enabled = f.Button1.Enabled
                                                End Sub))
        Assert.True(enabled)
        Assert.Contains("[ C L I C K ]        選択 ⇒    Bolt.sldprt", log)
    End Sub

    <Fact>
    Sub BrowseIsOnlyForComponentRowsAndAfterABrowseOnlyForItsRow()
        Dim enabled As New List(Of Boolean)
        Dim clickRows As Action(Of Form6) = Sub(f)
                                                ' Rows visited: 0 Top.sldasm, 6 Plate.sldprt, 3
                                                ' SubA.sldasm, 2 and 1 the Bolts. Before any Browse
                                                ' this gives False, False, True, True, True; after
                                                ' Browse on row 1 only row 1 still enables it,
                                                ' giving False four times, then True.
                                                For Each row As Integer In {0, 6, 3, 2, 1}
                                                    ClickRow(f, row)
                                                    enabled.Add(f.Button1.Enabled)
                                                Next
                                            End Sub
        Dialog(Sub(f)
                   clickRows(f)
                   Browse(f, 1, "Plate.sldprt")
                   clickRows(f)
               End Sub)
        Assert.Equal({False, False, True, True, True, False, False, False, False, True}, enabled)
    End Sub

    <Fact>
    Sub BrowseSetsTheChosenFileOnTheRowAndItsInstances()
        Dim plate As String = Path.Combine(Samples, "Plate.sldprt")
        Dim replaced() As String = Nothing, configurations() As String = Nothing
        Dim choices As Integer
        Dim log As String = Logged(Sub() Assert.Empty(Dialog(Sub(f)
                                                                 ' With all instances checked, Plate for row 1 fills
                                                                 ' rows 1 and 2, the two Bolts under Top.sldasm, with
                                                                 ' its path and Default; the configuration column
                                                                 ' gets one choice, the path is stored as ReplacePath
                                                                 ' and a REPLACE line is logged.
                                                                 Browse(f, 1, "Plate.sldprt")
                                                                 replaced = Column(f, 3)
                                                                 configurations = Column(f, 4)
                                                                 choices = CType(f.DataGridView1.Columns(4), DataGridViewComboBoxColumn).Items.Count
                                                             End Sub)))
        Assert.Equal({"", plate, plate, "", "", "", ""}, replaced)
        Assert.Equal({"", "Default", "Default", "", "", "", ""}, configurations)
        Assert.Equal(1, choices)
        Dim buffer As New Text.StringBuilder(1024)
        Form6.GetPrivateProfileString("ReplaceModel", "ReplacePath", "", buffer, buffer.Capacity, ini)
        Assert.Equal(plate, buffer.ToString())
        Assert.Contains("[R E P L A C E]        置換先 ⇒    Plate.sldprt" & vbTab & "Default" & vbTab & plate, log)
    End Sub

    <Fact>
    Sub BrowseRefusesTheSameFileAndConfigurationAndAFileWithoutConfigurations()
        Dim replaced() As String = Nothing
        Dim apply As Boolean = True
        Assert.Equal({"置換エラー: 置換前と置換後の部品名及びｺﾝﾌｨｷﾞｭﾚｰｼｮﾝ名は" & vbCrLf & "同名の為、置換が出来ません。",
                      "図面構成部品置き換え: ｺﾝﾌｨｷﾞｭﾚｰｼｮﾝの取得に失敗しました。"},
                     Dialog(Sub(f)
                                ' Bolt for a Bolt row with the same configuration is refused with
                                ' the first box and leaves Apply, Button2, disabled; the ini has
                                ' no configuration and fails with the second. Neither choice
                                ' leaves anything in the replace or configuration columns.
                                Browse(f, 1, "Bolt.sldprt")
                                apply = f.Button2.Enabled
                                Browse(f, 1, ini)
                                replaced = Column(f, 3).Concat(Column(f, 4)).ToArray()
                            End Sub))
        Assert.False(apply)
        Assert.All(replaced, Sub(cell) Assert.Equal("", cell))
    End Sub

    <Fact>
    Sub ConfigurationCellDropsDownAndItsChoiceGoesToTheSameInstances()
        Dim pin As String = OpenOwnDrawing()
        Dim droppedDown As Boolean
        Dim editable As New List(Of Boolean)
        Dim configurations() As String = Nothing
        Dialog(Sub(f)
                   Browse(f, 1, pin)
                   ' Making row 1's configuration cell current enters edit mode with the combo
                   ' already dropped down; picking index 1, Long, and ending the edit copies it to
                   ' rows 3 and 4, the Bolts inside SubB, but not to SubB's own row 2.
                   f.DataGridView1.CurrentCell = f.DataGridView1(4, 1)
                   Dim combo As DataGridViewComboBoxEditingControl = f.DataGridView1.EditingControl
                   droppedDown = combo.DroppedDown
                   combo.SelectedIndex = 1
                   f.DataGridView1.EndEdit()
                   configurations = Column(f, 4)
                   ' Neither row 2, which has no replacement, nor row 3, whose value came from row
                   ' 1, enters edit mode on becoming current.
                   For Each row As Integer In {2, 3}
                       f.DataGridView1.CurrentCell = f.DataGridView1(4, row)
                       editable.Add(f.DataGridView1.IsCurrentCellInEditMode)
                   Next
               End Sub)
        Assert.True(droppedDown)
        Assert.Equal({"", "Long", "", "Long", "Long"}, configurations)
        Assert.Equal({False, False}, editable)
    End Sub

    <Fact>
    Sub SameInstancesAreAllRowsOfTheNameUnderATopRowButOnlyTheSubtreeUnderADeeperParent()
        Dim pin As String = OpenOwnDrawing()
        Dim underTop() As String = Nothing, underSubAssembly() As String = Nothing
        Dialog(Sub(f)
                   ' Row 1's parent is the top row, so every Bolt row in the drawing, 1, 3 and 4,
                   ' gets Pin.
                   Browse(f, 1, pin)
                   underTop = Column(f, 3)
               End Sub)
        Dialog(Sub(f)
                   ' A new dialog starts blank; row 3's parent is SubB, so only the Bolts under
                   ' it, rows 3 and 4, get Pin and row 1 stays empty.
                   Browse(f, 3, pin)
                   underSubAssembly = Column(f, 3)
               End Sub)
        Assert.Equal({"", pin, "", pin, pin}, underTop)
        Assert.Equal({"", "", "", pin, pin}, underSubAssembly)
    End Sub

    <Fact>
    Sub AllInstancesBoxBlanksAndRestoresTheSameInstances()
        Dim plate As String = Path.Combine(Samples, "Plate.sldprt")
        Dim unchecked() As String = Nothing, checkedAgain() As String = Nothing
        Dialog(Sub(f)
                   Browse(f, 1, "Plate.sldprt")
                   ' Unchecking keeps only the browsed row 1 and blanks row 2; checking again
                   ' fills row 2 back. Each array is the seven replace cells followed by the seven
                   ' configuration cells.
                   f.CheckBox1.Checked = False
                   unchecked = Column(f, 3).Concat(Column(f, 4)).ToArray()
                   f.CheckBox1.Checked = True
                   checkedAgain = Column(f, 3).Concat(Column(f, 4)).ToArray()
               End Sub)
        Assert.Equal({"", plate, "", "", "", "", "", "", "Default", "", "", "", "", ""}, unchecked)
        Assert.Equal({"", plate, plate, "", "", "", "", "", "Default", "Default", "", "", "", ""}, checkedAgain)
    End Sub

    <Fact>
    Sub ApplyReplacesTheComponentInItsAssemblyOnlyAfterYesAndLogsTheResult()
        Dim drawing As ModelDoc2 = app.ActiveDoc
        Dim afterNo As String = Nothing, afterYes As String = Nothing
        Dim names() As String = Nothing
        Dialog(Sub(f)
                   ' Row 4 is Nut under SubA. The first Apply box takes No: nothing is logged and
                   ' Left stays 50, giving "" & 50. The second takes Yes: row 4 becomes Plate at
                   ' the same indent, the drawing stays active, an AFTER line is logged and Left
                   ' 70 is saved.
                   Browse(f, 4, "Plate.sldprt")
                   f.Left = 70
                   afterNo = Logged(Sub() f.Button2.PerformClick()) & Form6.GetPrivateProfileInt("ReplaceModel", "Left", 0, ini)
                   afterYes = Logged(Sub() f.Button2.PerformClick())
                   names = Column(f, 0)
               End Sub, DialogResult.No, DialogResult.Yes)
        Assert.Equal("50", afterNo)
        Assert.Equal("         Plate.sldprt", names(4))
        Assert.Same(drawing, app.ActiveDoc)
        Assert.Contains("[ A F T E R ]                 Plate.sldprt        Default        " & Path.Combine(Samples, "Plate.sldprt"), afterYes)
        Assert.Equal(70, Form6.GetPrivateProfileInt("ReplaceModel", "Left", 0, ini))
    End Sub

    <Fact>
    Sub ApplyAfterARefusedBrowseReplacesTheRowBrowsedNext()
        Dim names() As String = Nothing
        Dialog(Sub(f)
                   ' The refusal for Bolt on Bolt takes OK and the confirmation before replacing
                   ' takes Yes; the refused choice on row 1 leaves nothing behind, so the replace
                   ' acts on row 4.
                   Browse(f, 1, "Bolt.sldprt")
                   Browse(f, 4, "Plate.sldprt")
                   f.Button2.PerformClick()
                   names = Column(f, 0)
               End Sub, DialogResult.OK, DialogResult.Yes)
        Assert.Equal("         Plate.sldprt", names(4))
    End Sub

    <Fact>
    Sub ApplyTellsWhenTheReplaceFails()
        Dim gone As String = Path.Combine(Path.GetTempPath(), "Gone.sldprt")
        ' Gone.sldprt has a configuration, so Browse accepts it; deleting it before Apply makes
        ' the replace itself fail after the confirmation takes Yes, and row 4 keeps Nut.
        File.WriteAllText(gone, "configuration" & vbTab & "Default")
        Dim names() As String = Nothing
        Dim shown As List(Of String) = Dialog(Sub(f)
                                                  Browse(f, 4, gone)
                                                  File.Delete(gone)
                                                  f.Button2.PerformClick()
                                                  names = Column(f, 0)
                                              End Sub, DialogResult.Yes)
        Assert.Equal({"図面構成部品置換: ツールを開始してもよろしいですか?", "置換エラー: 構成部品の置換に失敗しました。"}, shown)
        Assert.Equal("         Nut.sldprt", names(4))
    End Sub

    <Fact>
    Sub CloseIsLoggedAndClosesTheDialog()
        Dim visible As Boolean = True
        Dim log As String = Logged(Sub() Dialog(Sub(f)
                                                    ' Button3 closes the dialog and logs a CLOSE line.
                                                    f.Button3.PerformClick()
                                                    visible = f.Visible
                                                End Sub))
        Assert.False(visible)
        Assert.Contains("[ C L O S E ]", log)
    End Sub

    <Fact>
    Sub ProfileCallsGiveDefaultsAndReadBackWhatWasWritten()
        Dim profile As String = Path.GetTempPath() & "\NorraVikProfile.ini"
        ' Deleting first makes the reads below see a missing file; File.Delete does nothing when
        ' the file is absent.
        File.Delete(profile)
        Dim buffer As New Text.StringBuilder(1024)
        ' On a missing file both reads give their defaults.
        Assert.Equal(50, Form6.GetPrivateProfileInt("ReplaceModel", "Left", 50, profile))
        Form6.GetPrivateProfileString("ReplaceModel", "Instance", "true", buffer, buffer.Capacity, profile)
        Assert.Equal("true", buffer.ToString())
        Form6.WritePrivateProfileString("ReplaceModel", "Left", "120", profile)
        Form6.WritePrivateProfileString("ReplaceModel", "ReplacePath", "/tmp/Plate.sldprt", profile)
        ' Section and key names match regardless of case, so this replaces Left;
        ' GetPrivateProfileInt takes the leading digits of 130px and gives 130.
        Form6.WritePrivateProfileString("replacemodel", "LEFT", "130px", profile)
        ' Writing Nothing deletes the key, so the read below falls back to its default, none.
        Form6.WritePrivateProfileString("ReplaceModel", "ReplacePath", Nothing, profile)
        Assert.Equal(130, Form6.GetPrivateProfileInt("REPLACEMODEL", "left", 50, profile))
        Form6.GetPrivateProfileString("ReplaceModel", "ReplacePath", "none", buffer, buffer.Capacity, profile)
        Assert.Equal("none", buffer.ToString())
    End Sub
End Class
