' Runs as a SolidWorks add-in. On load it checks the running SolidWorks revision and a license. It
' then adds a drawing-only command, as a menu item and a command-group toolbar button, that opens
' a dialog form, plus two license menu items under a shared kit menu unless something else already
' supplies them. ConnectToSW sets up shared state (application object, cookie, command manager,
' document table and the kit-menu flag) that DisconnectFromSW later uses to undo exactly what was
' added. The shared Register/Unregister functions write and delete the registry keys SolidWorks
' reads to list and autostart the add-in.
Option Strict Off
Option Explicit On
Option Infer Off
Imports SolidWorks.Interop.swconst
Imports SolidWorks.Interop.sldworks
Imports SolidWorksTools
Imports SolidWorksTools.File
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports Microsoft.Win32


<Guid("03c5f5da-93e6-4458-87cb-3fc193f0b27d"), _
ComVisible(True), _
SwAddinAttribute(Description:="図面構成部品置き換えツール", Title:="NorraVik", LoadAtStartup:=True)> _
Partial Public Class SwAddin
    Implements SolidWorks.Interop.swpublished.SwAddin

    Public Sub New()
        MyBase.New()
    End Sub

#Region "Local Variables"

    ''' <summary>
    ''' Declared WithEvents so SolidWorks application events can be routed to handlers in this
    ''' class; it is set in ConnectToSW and cleared in DisconnectFromSW.
    ''' </summary>
    Private WithEvents iSwApp As SldWorks
    Dim iCmdMgr As ICommandManager
    Dim addinID As Integer
    ''' <summary>
    ''' Maps each tracked ModelDoc2 to its DocumentEventHandler; a document appears at most once
    ''' because every add is guarded by Contains.
    ''' </summary>
    Dim openDocs As Hashtable
    Dim SwEventPtr As SldWorks


#End Region

#Region "SolidWorks Add-in Callbacks"

    Public ReadOnly Property SwApp() As SldWorks
        Get
            Return iSwApp
        End Get

    End Property

    Public ReadOnly Property CmdMgr() As ICommandManager
        Get
            Return iCmdMgr
        End Get
    End Property

    Public ReadOnly Property OpenDocumentsTable() As Hashtable
        Get
            Return openDocs
        End Get
    End Property

#End Region

#Region "UI Callbacks"
    Dim iBmp As BitmapHandler
    Dim ppage As UserPMPage
#End Region

#Region "Help Functions"

#End Region

#Region "SolidWorks Registration"
    ''' <summary>
    ''' Called by COM registration. It reads this class's SwAddinAttribute for the description and
    ''' title. If the attribute is absent, SWattr stays Nothing and the NullReferenceException
    ''' handler reports it.
    ''' </summary>
    <ComRegisterFunction()> _
    Public Shared Sub RegisterFunction(ByVal t As Type)
        Dim SWattr As SwAddinAttribute = Nothing
        Dim attr As Object() = _
      System.Attribute.GetCustomAttributes(GetType(SwAddin), _
      GetType(SwAddinAttribute))

        If attr.Length > 0 Then
            SWattr = DirectCast(attr(0), SwAddinAttribute)
        End If

        Try
            Dim hkcu, hklm As RegistryKey
            Dim keyname As String

            hklm = Registry.LocalMachine
            hkcu = Registry.CurrentUser

            ' Machine-wide key under which SolidWorks lists the add-in; the unnamed value 1 and
            ' the description and title come from the attribute.
            keyname = "SOFTWARE\SolidWorks\Addins\{" + t.GUID.ToString + "}"
            Dim addinkey As RegistryKey = hklm.CreateSubKey(keyname)
            addinkey.SetValue(Nothing, 1)
            addinkey.SetValue("Description", SWattr.Description)
            addinkey.SetValue("Title", SWattr.Title)

            ' Per-user startup key; its unnamed DWord 1 asks SolidWorks to load the add-in at
            ' startup.
            keyname = "Software\SolidWorks\AddInsStartup\{" + t.GUID.ToString + "}"
            addinkey = hkcu.CreateSubKey(keyname)
            addinkey.SetValue("", 1, RegistryValueKind.DWord)

        Catch ex As NullReferenceException
            Console.WriteLine("There was a problem registering this dll: SWattr is null.\n " & ex.Message)
            MessageBox.Show("There was a problem registering this dll: SWattr is null.\n" & ex.Message)
            Return
        Catch ex As Exception
            Console.WriteLine("There was a problem registering this dll: " & ex.Message)
            MessageBox.Show("There was a problem registering this dll: " & ex.Message)
            Return
        End Try
    End Sub

    ''' <summary>
    ''' Removes both keys written by RegisterFunction. DeleteSubKey throws if a key is missing, and
    ''' that case is caught and shown rather than propagated.
    ''' </summary>
    <ComUnregisterFunction()> _
    Public Shared Sub UnregisterFunction(ByVal t As Type)
        Try
            Dim hklm, hkcu As RegistryKey
            Dim keyname As String

            hklm = Registry.LocalMachine
            hkcu = Registry.CurrentUser

            keyname = "SOFTWARE\SolidWorks\Addins\{" + t.GUID.ToString + "}"
            hklm.DeleteSubKey(keyname)

            keyname = "Software\SolidWorks\AddInsStartup\{" + t.GUID.ToString + "}"
            hkcu.DeleteSubKey(keyname)

        Catch nle As NullReferenceException
            Console.WriteLine("There was a problem unregistering this dll: SWattr is null.\n " & nle.Message)
            MessageBox.Show("There was a problem unregistering this dll: SWattr is null.\n" & nle.Message)
            Return
        Catch e As Exception
            Console.WriteLine("There was a problem unregistering this dll: " & e.Message)
            MessageBox.Show("There was a problem unregistering this dll: " & e.Message)
            Return
        End Try
    End Sub

#End Region

#Region "ISwAddin Implementation"

    ''' <summary>
    ''' Must equal the cmdGroupID constant in AddCommandMgr, because RemoveCommandMgr removes the
    ''' group by this ID.
    ''' </summary>
    Public Const mainCmdGroupID As Integer = 0
    Public Const mainItemID1 As Integer = 0

    Public Const flyoutGroupID As Integer = 91

    ''' <summary>
    ''' Returning False refuses the connection. That happens on an unsupported revision or a failed
    ''' license check, and in both cases no menus or handlers are added.
    ''' </summary>
    Function ConnectToSW(ByVal ThisSW As Object, ByVal Cookie As Integer) As Boolean Implements SolidWorks.Interop.swpublished.SwAddin.ConnectToSW
        'SOLIDWORKSバージョンチェック
        Dim dtval As DateTime
        Dim TStr As String
        Dim dtmp As DateTime
        Dim myRegKey As RegistryKey

        dtval = "2010/03/01"

        Ckit.swApplication = ThisSW
        iSwApp = CType(ThisSW, SldWorks)
        addinID = Cookie
        'Setup callbacks
        iSwApp.SetAddinCallbackInfo(0, Me, addinID)
        ' SetAddinCallbackInfo, just above, registers this object so the method names passed as
        ' strings to AddMenuItem3 and AddCommandItem2 resolve to its public methods.
        iCmdMgr = iSwApp.GetCommandManager(Cookie)
        SwEventPtr = iSwApp
        ' Created before AttachEventHandlers runs, since attaching documents reads and fills this
        ' table.
        openDocs = New Hashtable


        Dim swVer As String
        Dim dVer As Double

        ' Only the first two characters of the revision string are used, e.g. "32.1.0" gives 32
        ' and is accepted, while "33.0.0" gives 33 and is rejected.
        swVer = iSwApp.RevisionNumber()
        dVer = Val(Microsoft.VisualBasic.Left(swVer, 2))

        '対応バージョン以外の場合、処理を抜ける
        '2024 Ver=32
        If dVer < 30 Or dVer > 32 Then
            ' Rejection path for revisions outside 30–32. Value "99" holds the time of the last
            ' rejection message, read back through implicit string-to-date conversion.
            myRegKey = Registry.CurrentUser.OpenSubKey("Software\CKIT\BTKIT0010100SWCK2010", True)
            If Not myRegKey Is Nothing Then
                TStr = myRegKey.GetValue("99", Format(My.Computer.Clock.LocalTime, "yyyy'/'MM'/'dd HH':'mm':'ss"))
                dtval = TStr
                dtmp = Format(My.Computer.Clock.LocalTime, "yyyy'/'MM'/'dd HH':'mm':'ss")
                ' If the last message was shown 0.5 to 30 seconds ago, e.g. 10 seconds, the add-in
                ' declines silently, so repeated load attempts in quick succession do not each
                ' show the message box.
                If ((((dtmp - dtval)).TotalSeconds >= 0.5) And ((dtmp - dtval).TotalSeconds <= 30)) Then
                    myRegKey.Close()
                    Return False
                End If
            End If
            Dim msgst As String
            msgst = "現在、使用中のツールはSolidWorks2024対応版です。" & ControlChars.Cr & ControlChars.Cr
            ' Revision 33 gets a message naming the next release; any other unsupported revision
            ' gets the generic text.
            If dVer = 33 Then
                msgst = msgst & "SolidWorks2025は、未対応バージョンのため、組込を中止します。"
            Else
                msgst = msgst & "未対応バージョンのため、組込を中止します。"
            End If
            MsgBox(msgst, MsgBoxStyle.Exclamation, "ＣＡＤ便利ツール")
            If Not myRegKey Is Nothing Then
                ' Stores the current time so the next rejection within the 30-second window is
                ' silent; the key is created if it was missing.
                myRegKey.SetValue("99", Format(My.Computer.Clock.LocalTime, "yyyy'/'MM'/'dd HH':'mm':'ss"))
                myRegKey.Close()
            Else
                Dim OpKey As RegistryKey

                OpKey = Registry.CurrentUser.CreateSubKey("Software\CKIT\BTKIT0010100SWCK2010")
                OpKey.SetValue("99", Format(My.Computer.Clock.LocalTime, "yyyy'/'MM'/'dd HH':'mm':'ss"))
                OpKey.Close()

            End If
            Return False
        End If


        If MTimeCheck.LicCheck(True) = False Then
            Return False
        End If

        ' Event handlers are attached before the menus are added, so documents already open are
        ' tracked from the start.
        AttachEventHandlers()
        AddCommandMgr()

        ' Adds the command to the drawing menu only, with ReplaceModel as the action and
        ' ReplaceModelEnable as the enable callback.
        iSwApp.AddMenuItem3(CType(swDocumentTypes_e.swDocDRAWING, Integer), addinID, "図面構成部品置き換え@ﾕｰﾃｨﾘﾃｨ", mainCmdGroupID, _
"ReplaceModel", "ReplaceModelEnable", _
"図面構成部品置き換え", _
"")

        Dim myRegKey1 As RegistryKey
        Dim TStr1 As String

        myRegKey1 = Registry.CurrentUser.OpenSubKey("Software\CKIT\BTKIT0010100SWCK2010", True)
        TStr1 = myRegKey1.GetValue("25", "")
        ' Value "25" stores "name,path to NorraVik.dll". It is rewritten only when the add-in
        ' directory differs from the stored path.
        If TStr1 <> "図面構成部品置き換え," & My.Application.Info.DirectoryPath & "\NorraVik.dll" Then
            myRegKey1.SetValue("25", "図面構成部品置き換え," & My.Application.Info.DirectoryPath & "\NorraVik.dll")
        End If

        'ｺﾚｸｼｮﾝｷｯﾄメニュー組み込み
        Ckit.g_AddinMenuSW = 1
        Dim SCount As Integer
        Dim iList As Integer
        Dim MList As Object

        ' If the kit menu already contains the license-return item, the flag is cleared so these
        ' two items are not added a second time.
        SCount = iSwApp.Frame.GetSubMenuCount(swDocumentTypes_e.swDocNONE, "ｺﾚｸｼｮﾝｷｯﾄ")
        If SCount > 0 Then
            MList = iSwApp.Frame.GetSubMenus(swDocumentTypes_e.swDocNONE, "ｺﾚｸｼｮﾝｷｯﾄ")
            For iList = 0 To SCount - 1
                If MList(iList) = "ライセンス返却" Then
                    Ckit.g_AddinMenuSW = 0
                    Exit For
                End If
            Next iList
        End If
        If Ckit.g_AddinMenuSW = 1 Then
            Dim ReadStr As String

            ' Value "06" holds a directory. If it is empty, or PririmexSWCKit.dll is not found
            ' there (Dir returns ""), this add-in supplies the two menu items.
            ReadStr = myRegKey1.GetValue("06", "")
            If ReadStr = "" Then
                iSwApp.AddMenuItem3(CType(swDocumentTypes_e.swDocNONE, Integer), addinID, "ライセンス返却@ｺﾚｸｼｮﾝｷｯﾄ", -1, "PririmexLHenkyaku", "", "コレクションキットツール", "")
                iSwApp.AddMenuItem3(CType(swDocumentTypes_e.swDocNONE, Integer), addinID, "残期間表示@ｺﾚｸｼｮﾝｷｯﾄ", -1, "PririmexLkcheck", "", "コレクションキットツール", "")
            Else
                If Dir(ReadStr & "\PririmexSWCKit.dll") = "" Then
                    iSwApp.AddMenuItem3(CType(swDocumentTypes_e.swDocNONE, Integer), addinID, "ライセンス返却@ｺﾚｸｼｮﾝｷｯﾄ", -1, "PririmexLHenkyaku", "", "コレクションキットツール", "")
                    iSwApp.AddMenuItem3(CType(swDocumentTypes_e.swDocNONE, Integer), addinID, "残期間表示@ｺﾚｸｼｮﾝｷｯﾄ", -1, "PririmexLkcheck", "", "コレクションキットツール", "")
                Else
                    'スタンプコレクションキットがインストールされている場合
                    Ckit.g_AddinMenuSW = 0
                End If
            End If
        End If
        ' The flag left here tells DisconnectFromSW whether this add-in owns the kit menu items.
        myRegKey1.Close()

        Return True
    End Function

    ''' <summary>
    ''' Undoes ConnectToSW in reverse order: command group, drawing menu item, kit menu items, then
    ''' event handlers.
    ''' </summary>
    Function DisconnectFromSW() As Boolean Implements SolidWorks.Interop.swpublished.SwAddin.DisconnectFromSW


        RemoveCommandMgr()

        iSwApp.RemoveMenu(CType(swDocumentTypes_e.swDocDRAWING, Integer), "図面構成部品置き換え@ﾕｰﾃｨﾘﾃｨ", "")

        'ｺﾚｸｼｮﾝｷｯﾄメニュー削除
        If Ckit.g_AddinMenuSW = 1 Then
            Dim myRegKey2 As RegistryKey
            Dim ReadStr As String

            ' The kit directory is checked again; if the kit DLL is now present there, the items
            ' are left in place and the flag is cleared instead of removing them.
            myRegKey2 = Registry.CurrentUser.OpenSubKey("Software\CKIT\BTKIT0010100SWCK2010", True)
            ReadStr = myRegKey2.GetValue("06", "")
            myRegKey2.Close()
            If ReadStr <> "" AndAlso Dir(ReadStr & "\PririmexSWCKit.dll") <> "" Then
                'スタンプコレクションキットがインストールされている場合
                Ckit.g_AddinMenuSW = 0
            Else
                iSwApp.RemoveMenu(CType(swDocumentTypes_e.swDocNONE, Integer), "ライセンス返却@ｺﾚｸｼｮﾝｷｯﾄ", "")
                iSwApp.RemoveMenu(CType(swDocumentTypes_e.swDocNONE, Integer), "残期間表示@ｺﾚｸｼｮﾝｷｯﾄ", "")
            End If
        End If

        DetachEventHandlers()

        ' Clearing the reference and then collecting releases the managed wrappers around
        ' SolidWorks COM objects.
        iSwApp = Nothing
        'The addin _must_ call GC.Collect() here in order to retrieve all managed code pointers 

        GC.Collect()

        Return True

    End Function

#End Region

#Region "UIHelper Functions"


    ''' <summary>
    ''' Builds the command group that carries the toolbar button and menu entry, taking icon bitmaps
    ''' from the folder that holds this assembly.
    ''' </summary>
    Public Sub AddCommandMgr()
        Dim bmpPath As String
        Dim thisAssembly As System.Reflection.Assembly
        Dim cmdGroup As ICommandGroup

        If iBmp Is Nothing Then
            iBmp = New BitmapHandler()
        End If

        Const cmdGroupID As Integer = 0

        Dim cmddis(2) As Integer
        cmddis(0) = 2  '使用不可時の表示設定
        cmddis(1) = 3
        cmddis(2) = 1

        'コマンドグループの作成
        Dim cmdIndex As Integer
        Dim title As String = "NorraVik"
        Dim toolTip As String = "NorraVik"

        Dim hr As Boolean
        Dim rID As Integer
        Dim cmdGroupHasIcons As Boolean = False

        thisAssembly = System.Reflection.Assembly.GetAssembly(Me.GetType())

        ' get the ID information stored in the registry
        Dim knownIDs As Object = Nothing
        hr = iCmdMgr.GetGroupDataFromRegistry(cmdGroupID, knownIDs)
        Dim cmdID1() As Integer = {mainItemID1}
        ' if the IDs don't match, reset the commandGroup ID list
        If hr AndAlso Not CompareIDs(CType(knownIDs, Integer()), cmdID1) Then
            ' When SolidWorks has stored a different ID list for this group, this flag is passed
            ' in the position that makes CreateCommandGroup2 ignore the previously saved layout,
            ' so stale items are not restored.
            cmdGroupHasIcons = True
        End If


        '  Setup the Command Manager
        cmdGroup = iCmdMgr.CreateCommandGroup2(cmdGroupID, title, toolTip, "", -1, cmdGroupHasIcons, rID)

        ' Either value being Nothing makes the rest of the setup impossible, so the method stops
        ' with an exception.
        If cmdGroup Is Nothing Or thisAssembly Is Nothing Then
            Throw New NullReferenceException()
        End If

        bmpPath = System.IO.Path.GetDirectoryName(thisAssembly.Location)

        cmdGroup.LargeIconList = bmpPath + "\ToolbarLarge.bmp"
        cmdGroup.SmallIconList = bmpPath + "\ToolbarSmall.bmp"
        cmdGroup.LargeMainIcon = bmpPath + "\MainIconLarge.bmp"
        cmdGroup.SmallMainIcon = bmpPath + "\MainIconSmall.bmp"

        Dim menuToolbarOption As Integer


        ' Adding the two item-type flags makes the command appear both as a menu item and as a
        ' toolbar button.
        menuToolbarOption = (CType(swCommandItemType_e.swMenuItem, Integer) + CType(swCommandItemType_e.swToolbarItem, Integer))

        ' Uses mainItemID1, the same ID compared against the registry list above, so the stored
        ' layout matches this command on the next load.
        cmdIndex = cmdGroup.AddCommandItem2("図面構成部品置換", -1, "図面上で構成部品を置換します。", "図面構成部品置換", -1, "ReplaceModel", "ReplaceModelEnable", mainItemID1, menuToolbarOption)

        cmdGroup.HasToolbar = True
        cmdGroup.HasMenu = True
        cmdGroup.Activate()

        thisAssembly = Nothing

    End Sub


    ''' <summary>
    ''' Any exception during cleanup is swallowed, so disconnecting continues to the menu removal
    ''' even if the group is already gone.
    ''' </summary>
    Public Sub RemoveCommandMgr()
        Try
            iBmp.Dispose()

            iCmdMgr.RemoveCommandGroup(mainCmdGroupID)
        Catch e As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Compares the two ID sets ignoring order by sorting copies, e.g. stored {0} and add-in {0}
    ''' give True, while {0,1} against {0} fails on the count check.
    ''' </summary>
    Public Function CompareIDs(ByVal storedIDs() As Integer, ByVal addinIDs() As Integer) As Boolean
        Dim storedList As List(Of Integer) = New List(Of Integer)(storedIDs)
        Dim addinList As List(Of Integer) = New List(Of Integer)(addinIDs)

        addinList.Sort()
        storedList.Sort()
        If addinList.Count <> storedList.Count Then
            Return False
        Else
            Dim i As Integer
            For i = 0 To addinList.Count - 1
                If addinList.Item(i) <> storedList.Item(i) Then
                    Return False
                End If
            Next i
        End If

        Return True
    End Function

#End Region

#Region "UI Methods"



#End Region

#Region "Document Handling Functions"

    Public Sub AttachEventHandlers()
        AttachSWEvents()

        'Attach event handlers to any existing docs
        AttachEventsToAllDocuments()
    End Sub

    Public Sub DetachEventHandlers()
        DetachSWEvents()

        Dim key As Object
        Dim doc As ModelDoc2
        Dim handler As DocumentEventHandler
        ' Keys are copied into an array first, so the loop is unaffected if the table changes
        ' while handlers detach.
        Dim docCount As Integer = openDocs.Count
        If docCount > 0 Then
            Dim keys(docCount - 1) As Object
            openDocs.Keys.CopyTo(keys, 0)
            For Each key In keys
                doc = CType(key, ModelDoc2)
                handler = CType(openDocs(doc), DocumentEventHandler)
                handler.DetachEventHandlers()
                handler = Nothing
                doc = Nothing
            Next
        End If
    End Sub

    ''' <summary>
    ''' Walks every open document through GetFirstDocument/GetNext. New documents get a handler;
    ''' documents already tracked only have their model views reconnected.
    ''' </summary>
    Public Sub AttachEventsToAllDocuments()
        Dim modDoc As ModelDoc2
        modDoc = CType(iSwApp.GetFirstDocument(), ModelDoc2)

        While Not modDoc Is Nothing
            If Not openDocs.Contains(modDoc) Then
                AttachModelDocEventHandler(modDoc)
            Else
                Dim mHandler As DocumentEventHandler
                mHandler = CType(openDocs(modDoc), DocumentEventHandler)
                If Not mHandler Is Nothing Then
                    mHandler.ConnectModelViews()
                End If
            End If
            modDoc = CType(modDoc.GetNext(),  _
             ModelDoc2)
        End While
    End Sub

    ''' <summary>
    ''' Chooses a part, assembly or drawing handler from the document type, initialises it with the
    ''' application and this add-in, attaches it and records it in openDocs.
    ''' </summary>
    Public Function AttachModelDocEventHandler(ByVal modDoc As ModelDoc2) As Boolean
        If (modDoc Is Nothing) Then
            Return False
        End If

        Dim handler As DocumentEventHandler = Nothing

        If Not openDocs.Contains(modDoc) Then
            Select Case modDoc.GetType()
                Case swDocumentTypes_e.swDocPART
                    handler = New PartEventHandler()
                Case swDocumentTypes_e.swDocASSEMBLY
                    handler = New AssemblyEventHandler()
                Case swDocumentTypes_e.swDocDRAWING
                    handler = New DrawingEventHandler()
                Case Else

            End Select
            handler.Init(iSwApp, Me, modDoc)
            handler.AttachEventHandlers()

            openDocs.Add(modDoc, handler)
        End If
    End Function

    ''' <summary>
    ''' Drops the document from the tracking table; the caller is responsible for having detached
    ''' the handler's events first.
    ''' </summary>
    Public Sub DetachModelEventHandler(ByVal modDoc As ModelDoc2)
        Dim handler As DocumentEventHandler

        handler = CType(openDocs(modDoc), DocumentEventHandler)
        openDocs.Remove(modDoc)
        modDoc = Nothing
        handler = Nothing
    End Sub


#End Region

#Region "SolidWorks Events"
    Public Function SldWorks_ActiveDocChangeNotify() As Integer

    End Function
    Public Function SldWorks_DocumentLoadNotify2(ByVal docTitle As String, ByVal docPath As String) As Integer

    End Function

    ''' <summary>
    ''' A new document is picked up by rescanning all open documents rather than using newDoc
    ''' directly.
    ''' </summary>
    Public Function SldWorks_FileNewNotify2(ByVal newDoc As Object, ByVal doctype As Integer, ByVal templateName As String) As Integer
        AttachEventsToAllDocuments()
    End Function

    Public Function SldWorks_ActiveModelDocChangeNotify() As Integer


    End Function

    ''' <summary>
    ''' After a file opens, the same rescan attaches a handler to it and leaves already tracked
    ''' documents as they are.
    ''' </summary>
    Public Function SldWorks_FileOpenPostNotify(ByVal FileName As String) As Integer
        AttachEventsToAllDocuments()
    End Function
#End Region

    ''' <summary>
    ''' Command action. It checks the license again without the flag used at connect, and shows the
    ''' form modally, disposing it once closed.
    ''' </summary>
    Public Sub ReplaceModel()
        If MTimeCheck.LicCheck(False) = False Then
            MsgBox("ライセンスの取得ができないため実行できません。", MsgBoxStyle.Exclamation, "ＣＡＤ便利ツール")
            Exit Sub
        End If

        Dim iSwForm As Form6
        iSwForm = New Form6
        iSwForm.ShowDialog()
        iSwForm.Dispose()

    End Sub

    ''' <summary>
    ''' Enable callback: 1 keeps the command available only while the active document is a drawing;
    ''' 0 disables it, including when no document is open.
    ''' </summary>
    Public Function ReplaceModelEnable() As Integer
        Dim thisModel As ModelDoc2
        Dim modType As swDocumentTypes_e
        '現在のドキュメントを取得
        thisModel = iSwApp.ActiveDoc
        If thisModel Is Nothing Then
            Return 0
        End If
        modType = thisModel.GetType
        If modType = swDocumentTypes_e.swDocDRAWING Then Return 1
        Return 0
    End Function

    ''' <summary>
    ''' Kit menu callbacks named in ConnectToSW; each passes straight to the matching Ckit routine.
    ''' </summary>
    Public Sub PririmexLkcheck()
        Ckit.Lkcheck()
    End Sub

    Public Sub PririmexLHenkyaku()
        Ckit.Henkyaku()
    End Sub

End Class
