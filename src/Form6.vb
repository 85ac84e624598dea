' Lists the components shown in the active SolidWorks drawing in a grid, lets the user pick a
' replacement part or assembly file and configuration for one row, and then swaps that component
' inside its parent assembly. Load walks the drawing's views, and ProcessDrawingComponent recurses
' through each view's component tree, adding indented rows, logging them and recording listed
' names in AssyArr. A cell click stores dgvRowindex; Button1 then fills that row's replacement
' path, rebuilds the configuration combo column and collects rows with the same component into
' gRowidx_SameInstance. Button2 opens the parent assembly, runs the replace and reloads the form
' in its after state. Window position, the replace path and the instance check box persist in
' Setup.ini beside the executable, and each step is appended to a log in the temp folder.
Option Explicit On


Imports System.IO
Imports System.Text
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports System.Windows

Public Class Form6

    ''' <summary>
    ''' Reads one value from the INI file into the caller's StringBuilder, truncated to nSize
    ''' characters; the Auto form picks the Unicode or ANSI entry point to match the platform.
    ''' </summary>
    Declare Auto Function GetPrivateProfileString Lib "KERNEL32.DLL" (ByVal lpAppName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As System.Text.StringBuilder, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
    ''' <summary>
    ''' Declared without Auto, so this uses the ANSI entry point and strings go through the system
    ''' code page, unlike the reads. A null lpString deletes the key: LPStr passes it on as null,
    ''' where Mono fails on Visual Basic's by-reference strings.
    ''' </summary>
    Declare Function WritePrivateProfileString Lib "KERNEL32.DLL" (ByVal lpAppName As String, ByVal lpKeyName As String, <MarshalAs(UnmanagedType.LPStr)> ByVal lpString As String, ByVal lpFileName As String) As Integer
    ''' <summary>
    ''' Returns the key as an integer, or nDefault when the section, the key or the file is missing.
    ''' </summary>
    Declare Auto Function GetPrivateProfileInt Lib "KERNEL32.DLL" (ByVal lpAppName As String, ByVal lpKeyName As String, ByVal nDefault As Integer, ByVal lpFileName As String) As Integer
    Declare Auto Function GetPrivateProfileSection Lib "KERNEL32.DLL" (ByVal appName As String, ByVal returnedString As String, ByVal bufferSize As Integer, ByVal fileName As String) As Integer

    ''' <summary>
    ''' Full path of Setup.ini; set in Load and used by every later INI write, so Button1 and
    ''' Button2 rely on Load having run first.
    ''' </summary>
    Friend iniFile As String = Nothing
    ''' <summary>
    ''' Log path built in Load; LogWrite receives it on every call, including from the click
    ''' handlers.
    ''' </summary>
    Friend LogTemp As String = Nothing
    Friend LogFile As String = Nothing
    ''' <summary>
    ''' Banner text for the log's start and end lines; Load sets it together with Status.
    ''' </summary>
    Friend Letter As String = Nothing
    ''' <summary>
    ''' Prefix written before every listed component in the log, telling a before-replace listing
    ''' from an after-replace listing.
    ''' </summary>
    Friend Status As String = Nothing

    Friend AppPath As String = Nothing
    ''' <summary>
    ''' SolidWorks session, taken from Ckit in Load and used afterwards by the file dialog,
    ''' configuration lookup, document activation and closing.
    ''' </summary>
    Friend swApp As SldWorks = Nothing
    Friend swDraw As DrawingDoc = Nothing
    Friend swRootDrawComp As DrawingComponent = Nothing
    Friend swDrawComp As DrawingComponent = Nothing
    Friend swComp As Component2 = Nothing
    Friend swView As SolidWorks.Interop.sldworks.View = Nothing
    ''' <summary>
    ''' Starts as the drawing in Load, is switched to the parent assembly in Button2 and back to the
    ''' active document afterwards, so its meaning depends on which step ran last.
    ''' </summary>
    Friend swModel As ModelDoc2 = Nothing
    Friend oModelDocExt As ModelDocExtension = Nothing
    Friend ColumnHead0 As Integer
    Friend ColumnHead1 As Integer
    Friend ColumnHead2 As Integer
    Friend ColumnHead3 As Integer
    ''' <summary>
    ''' Saved window position, read from the INI in Load with a default of 50 pixels.
    ''' </summary>
    Friend Loc_X As Integer
    Friend Loc_Y As Integer
    Friend AssyName As String = Nothing
    ''' <summary>
    ''' Names already given a grid row: root component Name2 values, child component Name2 values,
    ''' or drawing component names for views without a component. Load and ProcessDrawingComponent
    ''' check it before adding a view's root row; Button2 clears it before reloading.
    ''' </summary>
    Friend AssyArr As New ArrayList
    ''' <summary>
    ''' Title of the drawing, kept so Button2 can reactivate the drawing after closing the assembly.
    ''' </summary>
    Friend DocName As String = Nothing

    ''' <summary>
    ''' Runs as the form's Load event and again from Button2 after a replace; the sender decides
    ''' whether the listing is logged as before or after the replace.
    ''' </summary>
    Private Sub Form6_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        '--------- 二重起動防止
        Dim ProcessStopNum As Integer = 1
        ' The form continues only when the returned count is exactly 1; zero, negative and larger
        ' counts all close it.
        ProcessStopNum = Process.ProcessStop("SLDWORKS")   'SolidWorksの販数起動禁止

        If ProcessStopNum > 1 Or ProcessStopNum <= 0 Then  'Debug用
            MessageBox.Show("このﾏｼﾝで複数 SolidWorksｾｸｼｮﾝが起動されています。" & vbCrLf & "SolidWorksｾｸｼｮﾝを確認してください。", "SolidWorksｾｸｼｮﾝ", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.Close()
            Exit Sub
        End If

        '--------- 事前、事後の判断
        If sender IsNot Button2 Then
            Status = "[B E F O R E]"
            Letter = "==構成部品の置換前=="
        Else
            Status = "[ A F T E R ]"
            Letter = "==構成部品の置換後=="
        End If

        '--------- INI(Section)の読込(メイン画面の位置+その他データ)
        Dim retInt As Integer
        Try
            retInt = 0
            ' Setup.ini is looked for in the folder of the running assembly, not the working
            ' directory.
            AppPath = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location)
            iniFile = AppPath & "\Setup.ini"
            Dim bufRead As New StringBuilder(1024)

            '----------X---------
            retInt = GetPrivateProfileInt("ReplaceModel", "Left", 50, iniFile)
            Loc_X = retInt

            '----------Y---------
            retInt = 0
            retInt = GetPrivateProfileInt("ReplaceModel", "Top", 50, iniFile)
            Loc_Y = retInt

            '----------InstanceCommand---------
            retInt = 0
            ' Any text other than exactly "True" (for example "true" or "1") unchecks the box,
            ' because TF compares case-sensitively.
            GetPrivateProfileString("ReplaceModel", "Instance", "True", bufRead, bufRead.Capacity, iniFile)
            CheckBox1.Checked = TF(bufRead.ToString)
            bufRead = Nothing

        Catch ex As Exception
            MessageBox.Show("iniファイル内の[ReplaceModel]記述内容を確認して下さい。", "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.Close()
        End Try

        '--------- Logファイルの設定
        Dim DialogResultYN As Integer = 0
        Try
            ' Only the day of the month is in the name, so on the 7th the file is
            ' AssyReplaceList_07.log; the same file is reused on that day of every month and
            ' appended to.
            LogFile = System.IO.Path.GetTempPath & "AssyReplaceList_" & Format(Now(), "dd") & ".log"

            LogWrite(LogFile, "==========================================")
            LogWrite(LogFile, "[ S T A R T ]        " & Letter)
            LogWrite(LogFile, "==========================================")
        Catch ex As Exception
            DialogResultYN = CInt(MessageBox.Show("ログファイルを書き込むに失敗しました。" & vbCrLf & _
                                                   "ログを書き込まず続けて処理する場合「はい(Y)」" & vbCrLf & _
                                                   "処理を中止する場合「いいえ(N)」", "図面構成部品置き換え", _
                                                   MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1))
        End Try

        ' Choosing No leaves Load here, before the grid is built, so the form has no columns or
        ' rows.
        If DialogResultYN = DialogResult.No Then Exit Sub

        '--------- Formタイトルの寸法制御
        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.Sizable
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Top = Loc_Y
        Me.Left = Loc_X

        '--------- TextBoxの使用不可をしておく(DataGridViewCellClickで可能にする。セル移動時は不可へ向かう)
        TextBox1.Enabled = False
        Button1.Enabled = False
        Button2.Enabled = False

        '--------- DataGridViewの項目作成
        Try
            ' Mono makes the BindingContext on its first use, and then rebinds the grid, which ends the
            ' edit just begun and moves the current cell: so it is made here, before the grid has rows.
            Me.BindingContext = New BindingContext()
            ' Column indexes used everywhere below: 0 name (indented by depth), 1 configuration, 2
            ' original path, 3 replacement path, 4 replacement configuration combo, 5 select-by
            ' string, 6 marker "1" on the row chosen for the replace.
            With DataGridView1
                .Columns.Clear()
                .Columns.Add("Name", "構成部品名")
                .Columns.Add("Config", "ｺﾝﾌｨｷﾞｭﾚｰｼｮﾝ名")
                .Columns.Add("RefPath", "参照先パス")
                .Columns.Add("ReplacePath", "置換先パス")

                With .Columns
                    ' Starts with no items; fncSetDgvCmbValue replaces this column with one filled
                    ' from the chosen file's configurations.
                    Dim DGVColumn As New DataGridViewComboBoxColumn
                    DGVColumn.Name = "ReplaceConf"
                    DGVColumn.HeaderText = "置換先ｺﾝﾌｨｷﾞｭﾚｰｼｮﾝ"
                    .Add(DGVColumn)
                End With

                .Columns.Add("GetSelectByIdString", "選択用")
                .Columns.Add("FirstSelect", "選択")

                ' Columns 5 and 6 carry data for Button2 and CellClick and are never shown.
                .Columns(5).Visible = False
                .Columns(6).Visible = False

                .Columns(0).Frozen = False               '列固定
                .Columns(1).Frozen = False
                .Columns(2).Frozen = False
                .Columns(3).Frozen = False
                .Columns(4).Frozen = False

                .ScrollBars = ScrollBars.Both

                ' Column 4 is read-only only until fncSetDgvCmbValue swaps in a new column, which
                ' is not read-only, so the configuration combo becomes editable only after a
                ' replacement file has been picked.
                .Columns(0).ReadOnly = True              '編集禁止
                .Columns(1).ReadOnly = True
                .Columns(2).ReadOnly = True
                .Columns(3).ReadOnly = True
                .Columns(4).ReadOnly = True

                .Columns(0).Width = 100                  '列幅設定
                .Columns(1).Width = 100
                .Columns(2).Width = 150
                .Columns(3).Width = 150
                .Columns(4).Width = 140
                .RowHeadersVisible = False               '行見出し表示禁止
                .ColumnHeadersHeight = 25
                .ColumnHeadersHeightSizeMode = Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing

                .AllowUserToResizeRows = False
                .AllowUserToDeleteRows = False           '行削除禁止
                ' Users cannot add or delete rows, so row indexes stored in dgvRowindex and
                ' gRowidx_SameInstance stay valid until the next reload.
                .AllowUserToAddRows = False              '行追加を隠す
            End With

            ' Sorting is turned off because the name-column indentation and the stored row indexes
            ' depend on the order the tree was listed in.
            For Each dgc As DataGridViewColumn In DataGridView1.Columns
                dgc.SortMode = DataGridViewColumnSortMode.NotSortable             ' Sortを不可
            Next

        Catch ex As Exception

        End Try

        '--------- DataGridViewの項目に値作成
        Try
            Dim RtnBool As Boolean
            Dim rowidx As Integer = 0
            Dim swModelDType As Integer = 0
            Dim swView_Active As SolidWorks.Interop.sldworks.View = Nothing
            Dim Ret As Boolean = False
            Dim swComp As Component2 = Nothing
            Dim swSelMgr As SelectionMgr = Nothing
            Dim swSheet As Sheet = Nothing
            Dim strSelectBy As String
            Dim AssyCheck As Boolean = False

            ' Only a drawing document is walked; for any other document type the grid stays empty
            ' and only the title label is set.
            swApp = Ckit.swApplication
            swModel = swApp.ActiveDoc
            swModelDType = swModel.GetType

            DocName = swModel.GetTitle
            If swModelDType = swDocumentTypes_e.swDocDRAWING Then
                swDraw = CType(swModel, DrawingDoc)

                swSheet = CType(swDraw.GetCurrentSheet, Sheet)                   'Activeシートの取得
                swView_Active = CType(swDraw.ActiveDrawingView, SolidWorks.Interop.sldworks.View) 'アクティブビュー
                swView = CType(swDraw.GetFirstView(), SolidWorks.Interop.sldworks.View) 'Assy

                ' GetFirstView and GetNextView walk the views of the current sheet; each entry is
                ' activated and selected by name before its root component is read.
                Do While Not (swView Is Nothing)                                    'アクティブシート内のFirstView取得
                    'シートのアクティブ回復
                    RtnBool = swDraw.ActivateView(swView.GetName2)
                    ' An entry that cannot be activated as a view is tried as a sheet, so the
                    ' sheet entry in the list is also activated.
                    If RtnBool = False Then RtnBool = swDraw.ActivateSheet(swView.GetName2)
                    swModel.ClearSelection()

                    ' Only entries that DrawType maps to DRAWINGVIEW and that SelectByID2 can
                    ' select are listed; sheets and unknown types are skipped.
                    strSelectBy = DrawType(swView.Type)
                    Ret = swModel.Extension.SelectByID2(swView.GetName2, strSelectBy, 0, 0, 0, False, 0, Nothing, swSelectOption_e.swSelectOptionDefault)
                    If Ret = True Then
                        If strSelectBy = "DRAWINGVIEW" Then
                            swSelMgr = CType(swModel.SelectionManager, SelectionMgr)
                            ' The view is re-read from the selection, and the loop continues from
                            ' this object when it calls GetNextView below.
                            swView = CType(swSelMgr.GetSelectedObject5(1), SolidWorks.Interop.sldworks.View)
                            swDrawComp = swView.RootDrawingComponent
                            swComp = swDrawComp.Component

                            ' A view whose root has a component is expanded recursively, unless
                            ' that component's Name2 is already in AssyArr.
                            If Not swComp Is Nothing Then
                                AssyCheck = False
                                For Each Assy_Name As Object In AssyArr
                                    If Assy_Name = (swDrawComp.Component.Name2) Then
                                        AssyCheck = True
                                        Exit For
                                    End If
                                Next
                                If AssyCheck = False Then
                                    ProcessDrawingComponent(swDrawComp, "")
                                    AssyCheck = False
                                End If
                            Else
                                AssyCheck = False
                                For Each Assy_Name As Object In AssyArr
                                    If Assy_Name = (swDrawComp.Name) Then
                                        AssyCheck = True
                                        Exit For
                                    End If
                                Next
                                If AssyCheck = False Then

                                    ' A view without a component gets one row built from the
                                    ' view's referenced document and configuration, with empty
                                    ' select-by and marker cells, so CellClick keeps Button1
                                    ' disabled for it.
                                    DataGridView1.Rows.Add(System.IO.Path.GetFileName(swDrawComp.View.ReferencedDocument.GetPathName), swDrawComp.View.ReferencedConfiguration, _
                                                           swDrawComp.View.ReferencedDocument.GetPathName, "", "", "")

                                    AssyArr.Add(swDrawComp.Name)
                                    AssyCheck = False
                                    LogWrite(LogFile, Status & "        " & _
                                             System.IO.Path.GetFileName(swDrawComp.View.ReferencedDocument.GetPathName) & "        " & _
                                             swDrawComp.View.ReferencedConfiguration & "        " & _
                                             swDrawComp.View.ReferencedDocument.GetPathName)
                                End If
                            End If
                        End If
                    End If
                    swView = CType(swView.GetNextView(), SolidWorks.Interop.sldworks.View)
                Loop
            End If

            '----------------------------下部：常時保留-----------------------------------
            Label2.Text = swModel.GetTitle

        Catch ex As Exception
            ' Any failure while walking the views ends the listing with the rows added so far; the
            ' end banner below is still written.
            MessageBox.Show("図面の構成部品を取得できませんでした。", "図面構成部品置き換え", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        LogWrite(LogFile, "==========================================")
        LogWrite(LogFile, "[ E - N - D ]        " & Letter)
        LogWrite(LogFile, "==========================================")

    End Sub

#Region "図面ペース"
    ''' <summary>
    ''' Maps a view-type number from swDrawingViewTypes_e to the selection type string SelectByID2
    ''' expects: sheets give "SHEET", the listed view kinds give "DRAWINGVIEW" and anything else
    ''' gives "UNKNOWN".
    ''' </summary>
    Function DrawType(ByVal Type As Integer) As String
        Dim strBuf As String = "UNKNOWN"

        Select Case Type
            Case swDrawingViewTypes_e.swDrawingSheet
                strBuf = "SHEET"
            Case swDrawingViewTypes_e.swDrawingSectionView
                strBuf = "DRAWINGVIEW"
            Case swDrawingViewTypes_e.swDrawingDetailView
                strBuf = "DRAWINGVIEW"
            Case swDrawingViewTypes_e.swDrawingProjectedView
                strBuf = "DRAWINGVIEW"
            Case swDrawingViewTypes_e.swDrawingAuxiliaryView
                strBuf = "DRAWINGVIEW"
            Case swDrawingViewTypes_e.swDrawingStandardView
                strBuf = "DRAWINGVIEW"
            Case swDrawingViewTypes_e.swDrawingNamedView
                strBuf = "DRAWINGVIEW"
            Case swDrawingViewTypes_e.swDrawingRelativeView
                strBuf = "DRAWINGVIEW"
            Case swDrawingViewTypes_e.swDrawingDetachedView
                strBuf = "DRAWINGVIEW"
            Case swDrawingViewTypes_e.swDrawingAlternatePositionView
                strBuf = "DRAWINGVIEW"
            Case Else
                strBuf = "UNKNOWN"
        End Select

        DrawType = strBuf
    End Function
#End Region

#Region "図面コンポーネントを取得する"
    ''' <summary>
    ''' Adds a row for the component itself when it is not yet in AssyArr, then one row per child
    ''' that has a component, recursing into each child. StrSpc carries the indentation: a root call
    ''' with "" indents children by 3 spaces, and because each call adds 3 and passes 3 more,
    ''' grandchildren get 9 and the next level 15. subSetInfoSameInstance later reads these leading
    ''' spaces as depth. Errors are swallowed, so a failing subtree just stops adding rows.
    ''' </summary>
    Private Sub ProcessDrawingComponent(ByVal swDrawComp As DrawingComponent, ByVal StrSpc As String)
        Dim Ret As Boolean = False
        Try
            Ret = False
            StrSpc = StrSpc & "   "

            If Not swDrawComp.Component Is Nothing Then
                Dim Exist As Long = 0
                For Each Assy_Name As Object In AssyArr
                    If Assy_Name = (swDrawComp.Component.Name2) Then
                        Exist += 1
                        Exit For
                    End If
                Next

                If Exist = 0 Then
                    DataGridView1.Rows.Add(System.IO.Path.GetFileName(swDrawComp.Component.GetPathName), _
                                           swDrawComp.Component.ReferencedConfiguration, _
                                           swDrawComp.Component.GetPathName, "", "", _
                                           swDrawComp.Component.GetSelectByIDString)
                    AssyArr.Add(swDrawComp.Component.Name2)

                    LogWrite(LogFile, Status & "        " & _
                                System.IO.Path.GetFileName(swDrawComp.Component.GetPathName) & "        " & _
                                swDrawComp.Component.ReferencedConfiguration & "        " & _
                                swDrawComp.Component.GetPathName)
                End If


                Dim vChildComp As Object = Nothing
                Dim swChildComp As DrawingComponent = Nothing
                ' GetChildren returns an array of objects, or Nothing when there are no children.
                vChildComp = swDrawComp.GetChildren
                If vChildComp Is Nothing Then Return

                For Each vChild As Object In vChildComp
                    swChildComp = DirectCast(vChild, DrawingComponent)      '※型変換しないと.Nameを含め殆どのプロパティとメソッドが使用不可
                    ' A suppressed child has no component and gets no row.
                    If swChildComp.Component Is Nothing Then Continue For

                    ' Children are added without consulting AssyArr, so only the component passed
                    ' into this call is checked for repeats.
                    DataGridView1.Rows.Add(StrSpc & (System.IO.Path.GetFileName(swChildComp.Component.GetPathName)), _
                                           swChildComp.Component.ReferencedConfiguration, _
                                           swChildComp.Component.GetPathName, "", "", _
                                           swChildComp.Component.GetSelectByIDString)
                    AssyArr.Add(swChildComp.Component.Name2)

                    LogWrite(LogFile, Status & "        " & StrSpc & _
                             System.IO.Path.GetFileName(swChildComp.Component.GetPathName) & "        " & _
                             swChildComp.Component.ReferencedConfiguration & "        " & _
                             swChildComp.Component.GetPathName)
                    ' Depth-first order puts each child's subtree directly under its row, which
                    ' subSetInfoSameInstance depends on to find a component's siblings.
                    ProcessDrawingComponent(swChildComp, StrSpc & "   ")       'recursive
                Next

            Else 'component is empty when the view is suppressed

                For Each Assy_Name As Object In AssyArr
                    If Assy_Name = (swDrawComp.Name) Then
                        Ret = True
                        Exit For
                    End If
                Next

                If Ret = False Then
                    ' Only four values are given, so the select-by and marker cells of this row
                    ' stay empty.
                    DataGridView1.Rows.Add(System.IO.Path.GetFileName(swDrawComp.View.ReferencedDocument.GetPathName), _
                                           swDrawComp.View.ReferencedConfiguration, _
                                           swDrawComp.View.ReferencedDocument.GetPathName, "")

                    AssyArr.Add(swDrawComp.Name)

                    LogWrite(LogFile, Status & "        " & _
                             System.IO.Path.GetFileName(swDrawComp.View.ReferencedDocument.GetPathName) & "        " & _
                             swDrawComp.View.ReferencedConfiguration & "        " & _
                             swDrawComp.View.ReferencedDocument.GetPathName)
                End If

            End If

        Catch ex As Exception

        End Try

    End Sub
#End Region

#Region "ｺﾝﾌｨｷﾞｭﾚｰｼｮﾝ置換"
    ''' <summary>
    ''' Lets the user choose a replacement file for the clicked row (dgvRowindex), fills the
    ''' configuration combo from that file, marks the row for Button2 and mirrors the choice into
    ''' rows with the same component. When the original and replacement have the same file name and
    ''' configuration, the row and its mirrors are cleared again.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click

        Dim InitSelPath As String = Nothing
        Dim AssySpecPath As String = Nothing
        Dim ReplaceConfName As String = Nothing
        Dim FileNameExt As String = Nothing
        Dim strOpenFileName As String = Nothing
        Dim DgvTtlPath As String = ""
        Try
            '----------TextBoxの使用を不可(下記の操作で初めて使用可にする)
            DgvTtlPath = TextBox1.Text
            TextBox1.Enabled = False
            TextBox1.Text = ""

            '----------DataGridViewの対象パス取得
            AssySpecPath = CType(DataGridView1.Item(2, 0).Value, String)
            InitSelPath = CType(DataGridView1.Item(2, 1).Value, String)

            If InitSelPath Is Nothing Or InitSelPath = "" Then
                InitSelPath = swModel.GetPathName                              '無効なら配置トップ図を初期選択へ
            End If

            '----------新しい作業パス
            Dim Filter As String = Nothing
            Dim intFileType As Integer

            Filter = "部品 (*.prt;*.sldprt)|*.prt;*.sldprt|ｱｾﾝﾌﾞﾘ (*.asm;*.sldasm)|*.asm;*.sldasm|"
            ReplaceConfName = ""
            FileNameExt = ""
            ' SolidWorks' open dialog returns the chosen path and fills ReplaceConfName and
            ' FileNameExt through their by-reference arguments; an empty or Nothing result means
            ' the user cancelled.
            strOpenFileName = swApp.GetOpenFileName("置換先参照", "", Filter, intFileType, ReplaceConfName, FileNameExt)

            If strOpenFileName Is Nothing Or strOpenFileName = "" Then
                Exit Sub
            End If

            ' Rebuilds column 4 with the new file's configurations and preselects the one chosen
            ' in the dialog; on failure nothing in the row is changed.
            If fncSetDgvCmbValue(strOpenFileName, ReplaceConfName, dgvRowindex) = False Then
                TextBox1.Text = DgvTtlPath
                Exit Sub
            End If

            TextBox1.Text = strOpenFileName
            TextBox1.Enabled = False
            Button2.Enabled = True

            DataGridView1.Item(3, dgvRowindex).Value = strOpenFileName                   '選択セルにパスの記述
            ' The marker "1" in the hidden column is how Button2 and CellClick find the row chosen
            ' for replacement.
            DataGridView1.Item(6, dgvRowindex).Value = "1"                               '選択行のパスに記述した場合、SelectBy取得のセルに値=1を記述

            ' Must run after the row's path is set, because it reads dgvRowindex and copies the
            ' path and configuration to matching rows when CheckBox1 is checked.
            Call subSetInfoSameInstance(strOpenFileName, ReplaceConfName)

            ReplacePath = strOpenFileName
            ' Stored immediately so the last chosen path is kept in Setup.ini even if Button2 is
            ' never pressed.
            WritePrivateProfileString("ReplaceModel", "ReplacePath", strOpenFileName, iniFile)

            LogWrite(LogFile, "[R E P L A C E]        置換先 ⇒    " & System.IO.Path.GetFileName(strOpenFileName) & vbTab & ReplaceConfName & vbTab & strOpenFileName)

            '----------置換先ﾊﾟｽの比較
            Dim OrgPathNameExt As String = System.IO.Path.GetFileName(CType(DataGridView1.Item(2, dgvRowindex).Value, String))
            ' Column 1 holds the original configuration and column 4 the replacement configuration
            ' just set by fncSetDgvCmbValue.
            Dim OrgConfName As String = CType(DataGridView1.Item(1, dgvRowindex).Value, String)
            Dim RepPathNameExt As String = System.IO.Path.GetFileName(CType(DataGridView1.Item(3, dgvRowindex).Value, String))
            Dim RepConfName As String = CType(DataGridView1.Item(4, dgvRowindex).Value, String)

            ' The file name is compared case-insensitively and without its folder. A rejection
            ' blanks this row, its marker and its same-instance rows and drops the index list.
            If UCase(OrgPathNameExt) = UCase(RepPathNameExt) AndAlso OrgConfName = RepConfName Then
                MessageBox.Show("置換前と置換後の部品名及びｺﾝﾌｨｷﾞｭﾚｰｼｮﾝ名は" & vbCrLf & "同名の為、置換が出来ません。", "置換エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
                DataGridView1.Item(3, dgvRowindex).Value = ""                               '行全体を排斥処理として、初期化

                DataGridView1.Item(4, dgvRowindex).Value = ""
                DataGridView1.Item(6, dgvRowindex).Value = ""

                If Not gRowidx_SameInstance Is Nothing Then
                    Dim Intxr As Integer
                    For Intxr = 0 To UBound(gRowidx_SameInstance)
                        DataGridView1.Item(3, gRowidx_SameInstance(Intxr)).Value = ""
                        DataGridView1.Item(4, gRowidx_SameInstance(Intxr)).Value = ""
                    Next Intxr
                    gRowidx_SameInstance = Nothing
                End If
                Button2.Enabled = False
                TextBox1.Text = ""
            End If

            ' The clicked row becomes the row whose combo changes are pushed to the same-instance
            ' rows; this is set even when the replacement was rejected.
            gRowidx_TargetInstance = dgvRowindex

        Catch ex As Exception

        End Try

    End Sub
#End Region

#Region "置換実行"
    ''' <summary>
    ''' After confirmation, saves the form settings, takes the first row marked "1", derives its
    ''' parent assembly from the select-by string, replaces the component in that assembly, and then
    ''' reloads the form so the grid and the log show the state after the replace.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click

        Dim RepConfName As String
        Dim RepPathName As String
        Dim SelBoolean As Boolean
        Dim cntAry As Integer
        Dim Ary() As String
        Dim AssyPathName As String
        Dim OrgConfName As String
        Dim OrgPathName As String
        Dim ReplaceBoolean As Boolean
        Dim Return_Value As Integer
        Dim SI As Integer
        Dim swAssy As AssemblyDoc
        Try
            '----------メニュー起動時の処理
            Dim DialogResultYN As Integer = 0
            ' The default button is No, so pressing Enter cancels.
            DialogResultYN = CInt(MessageBox.Show("ツールを開始してもよろしいですか?", "図面構成部品置換", MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button2))
            If DialogResultYN = DialogResult.No Then Exit Sub                            '意図的に置換処理を中止する場合

        Catch ex As Exception

        End Try

        '------------位置をINIファイルへ上書き
        Try
            Dim strInsti As String = Nothing
            If CheckBox1.Checked = False Then
                strInsti = "False"
            Else
                strInsti = "True"
            End If

            ' Left and Top are saved so the next Load places the form where it is now.
            WritePrivateProfileString("ReplaceModel", "Left", CStr(Me.Left), iniFile)
            WritePrivateProfileString("ReplaceModel", "Top", CStr(Me.Top), iniFile)
            WritePrivateProfileString("ReplaceModel", "ReplacePath", ReplacePath, iniFile)
            WritePrivateProfileString("ReplaceModel", "Instance", strInsti, iniFile)

        Catch ex As Exception

        End Try

        OrgConfName = Nothing
        OrgPathName = Nothing
        RepPathName = Nothing
        RepConfName = Nothing
        SelBoolean = False
        ReplaceBoolean = False
        AssyPathName = Nothing
        Ary = Nothing
        cntAry = 0
        SI = 0

        Try
            '----------選択項目の設定
            Dim AryAssyStr As String = Nothing
            ' Only the first marked row is used; when no row is marked, every value below stays
            ' Nothing.
            For rowidx As Integer = 0 To DataGridView1.RowCount - 1 '選択された置換先Config名
                If DataGridView1.Item(6, rowidx).Value = "1" Then '選択された行

                    OrgConfName = CType(DataGridView1.Item(1, rowidx).Value, String) '選択されたｺﾝﾌｨｷﾞｭﾚｰｼｮﾝ名を取得
                    OrgPathName = CType(DataGridView1.Item(2, rowidx).Value, String)

                    RepPathName = CType(DataGridView1.Item(3, rowidx).Value, String)
                    RepConfName = CType(DataGridView1.Item(4, rowidx).Value, String)
                    AryAssyStr = CType(DataGridView1.Item(5, rowidx).Value, String)
                    Exit For
                End If
            Next rowidx

            '----------選択項目アセンブリパスの設定
            Ary = Split(AryAssyStr, "/")
            cntAry = UBound(Ary)

            If cntAry > 0 Then
                AssyPathName = Ary(cntAry)
                AssyPathName = Mid(AssyPathName, InStr(AssyPathName, "@") + 1, Len(AssyPathName) - InStr(AssyPathName, "@"))
                AssyPathName = Path.GetDirectoryName(OrgPathName) & "\" & AssyPathName & ".sldasm"
                AryAssyStr = Ary(cntAry)
            Else
                ' With a single segment such as "B-1@Top" the text after the last "@" gives
                ' "Top.sldasm", again looked for in the original component's folder.
                AssyPathName = Path.GetDirectoryName(OrgPathName) & "\" & Mid(AryAssyStr, InStrRev(AryAssyStr, "@") + 1, Len(AryAssyStr) - InStrRev(AryAssyStr, "@")) & ".sldasm"
            End If

            '----------上位アセンブリを開いて構成部品を置換
            SI = 2
            swModel.ViewZoomtofit2()
            ' The assembly is activated by file name only, with the silent open option, and its
            ' return code goes to Return_Value.
            swModel = swApp.ActivateDoc3(System.IO.Path.GetFileName(AssyPathName), False, swOpenDocOptions_e.swOpenDocOptions_Silent, Return_Value) 'アクティブドキュメント設定
            swAssy = swModel

            swModel.ClearSelection()
            swModel.ViewZoomtofit2()
            swModel.ClearSelection()
            ' The component is selected by its last select-by segment, which is relative to this
            ' assembly; ReplaceComponents acts on that selection and replaces every instance only
            ' when CheckBox1 is checked.
            SelBoolean = swModel.Extension.SelectByID2(AryAssyStr, "COMPONENT", 0, 0, 0, False, 0, Nothing, swSelectOption_e.swSelectOptionDefault)
            ReplaceBoolean = swAssy.ReplaceComponents(RepPathName, RepConfName, CheckBox1.Checked, True)

            ' The assembly window is closed whether the replace succeeded or not; the drawing is
            ' then reactivated by its saved title.
            swApp.CloseDoc(System.IO.Path.GetFileName(AssyPathName))

            If ReplaceBoolean = True Then
                Dim VwObj As Object = Nothing

                swApp.ActivateDoc2(DocName, False, Return_Value)
                swModel = swApp.ActiveDoc

                VwObj = swModel.ActiveView
                ' The drawing window is maximized and rebuilt so the views show the replaced
                ' component; the drawing is not saved.
                VwObj.FrameState = swWindowState_e.swWindowMaximized
                swModel.EditRebuild3()
                swModel.GraphicsRedraw2()
            End If

        Catch ex As Exception
            ' On an exception the assembly is closed too, and ReplaceBoolean is still False, so
            ' the failure message below follows.
            swApp.CloseDoc(System.IO.Path.GetFileName(AssyPathName))
        End Try

        ' This also runs after an exception in the replace: it tells the user that the replace
        ' failed and rebuilds whatever document is active at that point.
        If ReplaceBoolean = False Then                  '置換処理幾何要素の最終再建(保存はしない)
            MessageBox.Show("構成部品の置換に失敗しました。", "置換エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
            swModel = swApp.ActiveDoc
            swModel.EditRebuild3()
            swModel.GraphicsRedraw2()
        End If

        ' After closing, AssyArr is emptied and Load is run again with Button2 as sender, which
        ' relists the drawing and logs it under the after-replace status.
        Me.Close()
        AssyArr.Clear()
        Call Form6_Load(sender, e)

    End Sub
#End Region

#Region "閉じる"
    ''' <summary>
    ''' Logs that the user closed the form without replacing and closes it; no INI settings are
    ''' saved on this path.
    ''' </summary>
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click

        LogWrite(LogFile, "==========================================")
        LogWrite(LogFile, "[ C L O S E ]        ＜閉じるボタンが押下された＞ 置換処理中止！")
        LogWrite(LogFile, "==========================================")
        Me.Close()

    End Sub
#End Region

#Region "Check真偽値チェック"
    ''' <summary>
    ''' Returns True only for the exact text "True"; "true", "TRUE" or an empty string give False.
    ''' </summary>
    Function TF(ByVal CheckBoolean As String) As Boolean
        If CheckBoolean = "True" Then
            TF = True
        Else
            TF = False
        End If
    End Function
#End Region

#Region "[クリック中の行の名称取得]"
    ''' <summary>
    ''' Last clicked column and row; dgvRowindex is the row Button1 and subSetInfoSameInstance work
    ''' on, and a header click stores -1 here.
    ''' </summary>
    Friend dgvColumnIndex As Integer
    Friend dgvRowindex As Integer
    ''' <summary>
    ''' Decides whether Button1 may be used for the clicked row. A row without a select-by string (a
    ''' view without a component) always disables it. Before any row has a replacement path, every
    ''' other row enables it; once one has, only the row that is both marked "1" and the current
    ''' target enables it.
    ''' </summary>
    Private Sub DataGridView1_CellClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridView1.CellClick
        Dim strCmpName As String
        Dim strRefExt As String

        Dim CheckFlg As Boolean = False
        '------------ヘッダ部分のグリッドサイズ変更禁止のイベントで項目欄と稼働領域の幅を均一化
        Try
            DataGridView1.ColumnHeadersHeight = 25                         'ヘッダ部分はセルでないので、クリック出来る事で定義出来た
            dgvColumnIndex = e.ColumnIndex
            dgvRowindex = e.RowIndex                                   'グリッドを動かさない事で、クリックの行数を取得(Current他は不可)

            If e.RowIndex < 0 Then
                LogWrite(LogFile, "[ C L I C K ]        ヘッダクリック ⇒    " & DataGridView1.Columns(e.ColumnIndex).HeaderCell.Value)
                Exit Sub
            End If

            strRefExt = Path.GetExtension(CType(DataGridView1.Item(2, e.RowIndex).Value, String))   '置換選択元パス
            Dim intCount As Integer = 0
            Dim intForCnt As Integer = 0
            intCount = DataGridView1.RowCount
            For intForCnt = 0 To intCount - 1
                If DataGridView1.Item(3, intForCnt).Value <> "" Then
                    CheckFlg = True
                    Exit For
                End If
            Next
            ' And binds tighter than Or here, so this reads as (a replacement exists and this row
            ' is not marked) or (this row has no select-by string).
            If CheckFlg = True And _
                DataGridView1.Item(6, e.RowIndex).Value <> "1" _
                Or (DataGridView1.Item(5, e.RowIndex).Value = "") Then
                Button1.Enabled = False       'パスセルが空白の行の場合は、直接のパス記述の参照起動にしておく
            Else
                If CheckFlg = True And gRowidx_TargetInstance <> e.RowIndex Then
                    Button1.Enabled = False       'パスセルが空白の行の場合は、直接のパス記述の参照起動にしておく
                Else
                    Button1.Enabled = True        'パスセルが空白の行の場合は、直接のパス記述の参照起動となるが、通常操作の通り、参照ボタンを押下しないと起動しない
                End If
            End If
        Catch ex As Exception

        End Try
        ' A header click has already left the handler, so this runs only for data rows; TrimStart
        ' drops the depth indentation before logging.
        strCmpName = CType(DataGridView1.Item(0, e.RowIndex).Value, String)
        strCmpName = strCmpName.TrimStart()
        LogWrite(LogFile, "[ C L I C K ]        選択 ⇒    " & strCmpName)
    End Sub
#End Region

#Region "Logファイル記録"
    ''' <summary>
    ''' Appends one timestamped line in the system's default encoding, creating the file when it
    ''' does not exist. A failure shows a message and returns normally, so callers continue. The
    ''' parameter Letter hides the form's field of the same name.
    ''' </summary>
    Public Sub LogWrite(ByVal strPath As String, ByVal Letter As String)
        Dim Title As String = "図面構成部品置き換え"
        Try
            Using sw As New System.IO.StreamWriter(strPath, True, System.Text.Encoding.Default)
                sw.Write("[" & Format(Now(), "yyyy.MM.dd HH:mm:ss") & "] " & Letter & vbCrLf)
                sw.Close()
            End Using
        Catch ex As Exception
            MessageBox.Show("ログファイルへの書き込みができません。" & vbCrLf & _
                             "ログファイルが開かれている可能性があります。" & vbCrLf & _
                             "ログファイルを閉じた後に改めてツール実行をお願いします。", _
                             Title, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

    End Sub
#End Region

#Region "セル編集制御"
    ''' <summary>
    ''' Blocks editing of the configuration combo when it is empty (no replacement file yet) and in
    ''' every same-instance row, so only the target row's combo can be changed and the others follow
    ''' it.
    ''' </summary>
    Private Sub DataGridView1_CellBeginEdit(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles DataGridView1.CellBeginEdit
        ' With On Error Resume Next, a failing check simply moves on to the next line instead of
        ' raising.
        On Error Resume Next
        Dim dgv As DataGridView = DirectCast(sender, DataGridView)
        Dim ComboColumnName As String = "ReplaceConf"
        If dgv.Columns(e.ColumnIndex).Name <> ComboColumnName Then Exit Sub      '呼び返された列が、お目当てのComboBox(ReplaceConf)では無かった場合
        If dgv(ComboColumnName, e.RowIndex).Value = "" Then
            e.Cancel = True                                                    'ComboBoxに値が特に記述されていない場合はキャンセル(空白セル)
            Exit Sub
        End If
        If Not gRowidx_SameInstance Is Nothing Then                              '個数に関わらず配列として宣言されている場合、１個でも２個でも同様に記録がある場合
            If Array.IndexOf(gRowidx_SameInstance, e.RowIndex) <> -1 Then        '配列宣言されている場合、作られた配列の１部が選択されたRowIndex行である場合のみCancel
                e.Cancel = True
            End If
        End If
    End Sub
#End Region
#Region "ｲﾝｽﾀﾝｽCheck ON/OFF時の処理"
    ''' <summary>
    ''' With the box checked, the target row's replacement path and configuration are copied to
    ''' every same-instance row; unchecked, those rows are cleared. The target row itself is left
    ''' unchanged either way.
    ''' </summary>
    Private Sub CheckBox1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox1.CheckedChanged
        On Error Resume Next
        If Not gRowidx_SameInstance Is Nothing Then
            Dim TransValu As String = ""
            Dim TransConf As String = ""
            If CheckBox1.Checked = True Then
                TransValu = CType(DataGridView1(3, gRowidx_TargetInstance).Value, String)
                TransConf = CType(DataGridView1(4, gRowidx_TargetInstance).Value, String)
                Dim CntVal As Integer = 0
                For CntVal = 0 To UBound(gRowidx_SameInstance)
                    DataGridView1(3, gRowidx_SameInstance(CntVal)).Value = TransValu
                    DataGridView1(4, gRowidx_SameInstance(CntVal)).Value = TransConf
                Next
            Else
                Dim CntVal As Integer = 0
                For CntVal = 0 To UBound(gRowidx_SameInstance)
                    DataGridView1(3, gRowidx_SameInstance(CntVal)).Value = ""
                    DataGridView1(4, gRowidx_SameInstance(CntVal)).Value = ""
                Next
            End If
        End If
    End Sub
#End Region

#Region "部品名にコンフィグレーションのコンボボックスメソッド"
    ''' <summary>
    ''' Builds a new combo column from the configuration names of the chosen file and puts it at the
    ''' position of the current ReplaceConf column. The items belong to the column, so every row
    ''' offers the same list. pDgvCellEnterFlg is off during the swap so that current-cell changes
    ''' do not open an editor.
    ''' </summary>
    Private Function fncSetDgvCmbValue(ByVal ReplacePath As String, ByVal strSelectConf As String, ByVal intSelectRowidx As Integer) As Boolean
        On Error Resume Next
        pDgvCellEnterFlg = False
        Dim objClm As New DataGridViewComboBoxColumn
        Dim strClmNam As String = "ReplaceConf"
        Dim strClmHdr As String = "置換先ｺﾝﾌｨｷﾞｭﾚｰｼｮﾝ"
        ' Nothing comes back when SolidWorks cannot read the file's configurations; the column is
        ' then left as it was and False is returned.
        Dim strConfigs() As String = swApp.GetConfigurationNames(ReplacePath)
        If Not strConfigs Is Nothing Then
            For intCnt As Integer = 0 To UBound(strConfigs)
                objClm.Items.Add(strConfigs(intCnt))
            Next
        Else
            MessageBox.Show("ｺﾝﾌｨｷﾞｭﾚｰｼｮﾝの取得に失敗しました。", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End If

        With DataGridView1
            ' Insert before Remove keeps the index: with ReplaceConf at 4, the new column goes in
            ' at 4 and the old one, now at 5, is removed, so column 4 again holds the
            ' configurations.
            .Columns.Insert(.Columns(strClmNam).Index, objClm)
            .Columns.Remove(strClmNam)
            objClm.Name = strClmNam
            objClm.HeaderText = strClmHdr
            ' Preselects the configuration returned by the open dialog for the target row.
            .Rows(intSelectRowidx).Cells(4).Value = strSelectConf
        End With
        pDgvCellEnterFlg = True
        Return True
    End Function
#End Region

#Region "ComboBoxSelectから取得(DataGridView1は、関数中で使う変数を同名Nameで返還)"
    ''' <summary>
    ''' Attaches the combo handler only when CheckBox1 is checked and the editor belongs to
    ''' ReplaceConf, so configuration changes are mirrored only while all instances are being
    ''' replaced.
    ''' </summary>
    Private Sub DataGridView1_EditingControlShowing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles DataGridView1.EditingControlShowing
        On Error Resume Next
        If CheckBox1.Checked = False Then Exit Sub
        If TypeOf e.Control Is DataGridViewComboBoxEditingControl Then         'コンボボックス列があった場合にコンボボックスデータの
            Dim dgv As DataGridView = DirectCast(sender, DataGridView)
            If dgv.CurrentCell.OwningColumn.Name = "ReplaceConf" Then
                pDgvComboBox = DirectCast(e.Control, DataGridViewComboBoxEditingControl)
                AddHandler pDgvComboBox.SelectedIndexChanged, AddressOf dataGridViewComboBox_SelectedIndexChanged
            End If
        End If
    End Sub
#End Region
#Region "入力を完了すると、変数にIDX番号に代入"
    ''' <summary>
    ''' Detaches the handler at the end of each edit; the grid reuses its editing control, so
    ''' without this each edit would add another handler to the same control.
    ''' </summary>
    Private Sub DataGridView1_CellEndEdit(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridView1.CellEndEdit
        On Error Resume Next
        If pDgvComboBox IsNot Nothing Then
            RemoveHandler pDgvComboBox.SelectedIndexChanged, AddressOf dataGridViewComboBox_SelectedIndexChanged
            pDgvComboBox = Nothing
        End If
    End Sub
#End Region
#Region "全ての同名構成部品へ代入"
    ''' <summary>
    ''' Runs while the target row's combo is being edited and writes the selected configuration to
    ''' column 4 of every same-instance row; edits in other rows are ignored.
    ''' </summary>
    Private Sub dataGridViewComboBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        On Error Resume Next
        If Not gRowidx_SameInstance Is Nothing Then
            Dim ddlbcom As DataGridViewComboBoxEditingControl = DirectCast(sender, DataGridViewComboBoxEditingControl)
            If ddlbcom.EditingControlRowIndex = gRowidx_TargetInstance Then
                With DataGridView1
                    Dim IntCnt As Integer = 0
                    For IntCnt = 0 To UBound(gRowidx_SameInstance)
                        .Rows(gRowidx_SameInstance(IntCnt)).Cells(4).Value = ddlbcom.SelectedItem.ToString
                    Next
                End With
            End If
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Combo editor currently hooked by EditingControlShowing, or Nothing when no edit is active.
    ''' </summary>
    Private pDgvComboBox As DataGridViewComboBoxEditingControl = Nothing
    ''' <summary>
    ''' Off until the first successful fncSetDgvCmbValue and switched off during each column swap;
    ''' CellEnter opens editors only while it is on.
    ''' </summary>
    Private pDgvCellEnterFlg As Boolean = False
#Region "DataGridView1_CellEnter発生時の処理"
    ''' <summary>
    ''' When the flag is on, entering a configuration cell starts editing at once and drops the list
    ''' down, so one click is enough to choose.
    ''' </summary>
    Private Sub DataGridView1_CellEnter(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridView1.CellEnter
        On Error Resume Next
        If pDgvCellEnterFlg = False Then Exit Sub
        Dim dgv As DataGridView = DirectCast(sender, DataGridView)
        If dgv.Columns(e.ColumnIndex).Name = "ReplaceConf" Then
            If TypeOf dgv.Columns(e.ColumnIndex) Is DataGridViewComboBoxColumn Then
                dgv.BeginEdit(False)
                Dim ddlb As DataGridViewComboBoxEditingControl = DirectCast(DataGridView1.EditingControl, DataGridViewComboBoxEditingControl)
                If ddlb IsNot Nothing Then
                    ddlb.DroppedDown = True
                End If
            End If
        End If
    End Sub
#End Region

#Region "全ての同名構成部品へ代入"
    ''' <summary>
    ''' Rows holding the same component as the target row, filled by subSetInfoSameInstance and
    ''' cleared when a replacement is rejected.
    ''' </summary>
    Friend gRowidx_SameInstance() As Integer = Nothing
    Friend gRowidx_TargetInstance As Integer = 0
    Friend ReplacePath As String = Nothing
    Friend KeepRowIndex As Integer = 0
    ''' <summary>
    ''' Finds rows that hold the same component as the clicked row. It walks upward to the nearest
    ''' row with less indentation: if that row has no indentation at all, every row in the grid is
    ''' searched; otherwise only the rows after it that are indented deeper, stopping at the first
    ''' that is not. Matching rows, compared without indentation, are stored in gRowidx_SameInstance
    ''' and, when CheckBox1 is checked, given the same path and configuration.
    ''' </summary>
    Private Sub subSetInfoSameInstance(ByVal strRepPath As String, ByVal strCfg As String)
        On Error Resume Next
        Dim intTargetItemTabCnt As Integer
        Dim NowOrg_RowCmpname As String = CType(DataGridView1.Item(0, dgvRowindex).Value, String)
        ' Counts the indentation: for "         Bolt.sldprt" the trimmed name is removed, leaving
        ' 9 spaces, so the count is 9.
        intTargetItemTabCnt = NowOrg_RowCmpname.Replace(Trim(NowOrg_RowCmpname), "").Length
        Dim Pre_RowCmpname As String = ""
        Dim PreTabCnt As Integer = 0
        Dim intHoldIdxBaseAsm As Integer = 0
        Dim intHoldCmpnameTabCnt1 As Integer = 0
        Dim intHoldCmpnameTabCnt2 As Integer = 0
        Dim intSetIdxCnt As Integer = 0
        Dim intFlgBaseAsm As Integer = 0
        ' When the clicked row is row 0 the loop body never runs, so the flag stays 0 and the scan
        ' below starts at row 0 with a depth of 0.
        For intForCnt As Integer = dgvRowindex To 0 Step -1
            If intForCnt <> dgvRowindex Then
                Pre_RowCmpname = CType(DataGridView1.Item(0, intForCnt).Value, String)
                PreTabCnt = Pre_RowCmpname.Replace(Trim(Pre_RowCmpname), "").Length
                intHoldIdxBaseAsm = intForCnt
                intHoldCmpnameTabCnt1 = PreTabCnt
                ' A top-level row is tested first, so for a child indented 3 whose parent has no
                ' indentation the whole grid is searched.
                If PreTabCnt = 0 Then intFlgBaseAsm = 1 : Exit For
                If intTargetItemTabCnt > PreTabCnt Then intFlgBaseAsm = 2 : Exit For
            End If
        Next
        If intFlgBaseAsm = 1 Then
            For intForCnt As Integer = 0 To DataGridView1.RowCount - 1
                If intForCnt <> dgvRowindex Then
                    Pre_RowCmpname = CType(DataGridView1.Item(0, intForCnt).Value, String)
                    If Trim(NowOrg_RowCmpname) = Trim(Pre_RowCmpname) Then
                        ReDim Preserve gRowidx_SameInstance(intSetIdxCnt)
                        gRowidx_SameInstance(intSetIdxCnt) = intForCnt
                        intSetIdxCnt += 1
                        If CheckBox1.Checked = True Then
                            DataGridView1.Item(3, intForCnt).Value = strRepPath
                            DataGridView1.Item(4, intForCnt).Value = strCfg
                        End If
                    End If
                End If
            Next
        Else
            ' Rows inside the parent's subtree follow it directly because the listing is
            ' depth-first; the first row indented no deeper than the parent ends the scan.
            For intForCnt As Integer = intHoldIdxBaseAsm To DataGridView1.RowCount - 1
                If intForCnt <> intHoldIdxBaseAsm And intForCnt <> dgvRowindex Then
                    Pre_RowCmpname = CType(DataGridView1.Item(0, intForCnt).Value, String)
                    intHoldCmpnameTabCnt2 = Pre_RowCmpname.Replace(Trim(Pre_RowCmpname), "").Length
                    If intHoldCmpnameTabCnt1 < intHoldCmpnameTabCnt2 Then
                        If Trim(NowOrg_RowCmpname) = Trim(Pre_RowCmpname) Then
                            ReDim Preserve gRowidx_SameInstance(intSetIdxCnt)
                            gRowidx_SameInstance(intSetIdxCnt) = intForCnt
                            intSetIdxCnt += 1
                            If CheckBox1.Checked = True Then
                                DataGridView1.Item(3, intForCnt).Value = strRepPath
                                DataGridView1.Item(4, intForCnt).Value = strCfg
                            End If
                        End If
                    Else : Exit Sub
                    End If
                End If
            Next
        End If

    End Sub
#End Region

End Class
