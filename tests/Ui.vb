<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' What a user does around the tests: answers message boxes, opens the sample files in the
''' SolidWorks stand-in and reads the dialog's log.
''' </summary>
Module Ui
    Public ReadOnly Samples As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "samples")

    ' Runs action, answering each message box it shows with the next of answers (OK once none is
    ' left); returns the boxes as "caption: text".
    Function Answering(ByVal action As Action, ByVal ParamArray answers() As DialogResult) As List(Of String)
        Dim seen As New List(Of String)
        Dim answered As New HashSet(Of Form)
        Dim left As New Queue(Of DialogResult)(answers)
        Using timer As New Timer With {.Interval = 50}
            AddHandler timer.Tick,
                Sub()
                    For Each box As Form In Application.OpenForms.Cast(Of Form)().ToList()
                        If box.GetType().Name = "MessageBoxForm" AndAlso answered.Add(box) Then
                            Dim text As FieldInfo = box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                            seen.Add(box.Text & ": " & CStr(text.GetValue(box)))
                            box.DialogResult = If(left.Count > 0, left.Dequeue(), DialogResult.OK)
                        End If
                    Next
                End Sub
            timer.Start()
            action()
        End Using
        Return seen
    End Function

    ' Opens a sample by name, or any model file by its full path.
    Function Open(ByVal app As SldWorks, ByVal name As String) As ModelDoc2
        Dim errors, warnings As Integer
        Return app.OpenDoc6(Path.Combine(Samples, name), 0, 0, "", errors, warnings)
    End Function

    ' The log lines written by action.
    Function Logged(ByVal action As Action) As String
        Dim log As String = Path.GetTempPath() & "AssyReplaceList_" & Format(Now(), "dd") & ".log"
        Dim before As Long = If(File.Exists(log), New FileInfo(log).Length, 0)
        action()
        Using reader As New StreamReader(log)
            reader.BaseStream.Position = before
            Return reader.ReadToEnd()
        End Using
    End Function
End Module
