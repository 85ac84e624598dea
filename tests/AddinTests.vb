Imports Microsoft.Win32

''' <summary>
''' xUnit builds a new AddinTests for each test, so every test starts with its own SldWorks and an
''' add-in that has not connected yet.
''' </summary>
Public Class AddinTests
    Private ReadOnly app As New SldWorks()
    Private ReadOnly addin As New SwAddin()
    ''' <summary>
    ''' Both constants are whole "caption: text" entries as Answering records them: the first for
    ''' the box ConnectToSW shows when the licence is refused, the second for the box ReplaceModel
    ''' shows after that.
    ''' </summary>
    Private Const LicenceRefused As String = "ライセンス: ライセンスを取得できませんでした。"
    Private Const ReplaceRefused As String = "ＣＡＤ便利ツール: ライセンスの取得ができないため実行できません。"

    Private Function Connect(ByVal addin As SwAddin, ByVal app As SldWorks) As List(Of String)
        ' Starting at True lets the assertion below prove that ConnectToSW itself returned False;
        ' with the licence never had in these tests, every connect ends that way and only the
        ' message boxes it shows differ.
        Dim result As Boolean = True
        Dim seen As List(Of String) = Answering(Sub() result = addin.ConnectToSW(app, 1))
        Assert.False(result)
        Return seen
    End Function

    <Fact>
    Sub RegistrationWritesAndUnregistrationRemovesTheAddinKeys()
        ' Registration must show no message box and write two keys named by the class GUID in
        ' braces: the add-in key under HKLM, with default value 1, title and description, and a
        ' startup key under HKCU.
        Dim guid As String = "{" & GetType(SwAddin).GUID.ToString() & "}"
        Dim addinKey As String = "SOFTWARE\SolidWorks\Addins\" & guid
        Dim startupKey As String = "Software\SolidWorks\AddInsStartup\" & guid
        Assert.Empty(Answering(Sub() SwAddin.RegisterFunction(GetType(SwAddin))))
        Using key As RegistryKey = Registry.LocalMachine.OpenSubKey(addinKey)
            Assert.Equal({"1", "NorraVik", "図面構成部品置き換えツール"}, {key.GetValue("").ToString(), key.GetValue("Title"), key.GetValue("Description")})
        End Using
        ' Comparing with the Integer 1 requires the startup value to be stored as a number, so a
        ' string "1" would fail here, while the add-in key's default above is compared as text.
        Assert.Equal(1, Registry.CurrentUser.OpenSubKey(startupKey).GetValue(""))
        Assert.Empty(Answering(Sub() SwAddin.UnregisterFunction(GetType(SwAddin))))
        ' Unregistration must remove both keys, so OpenSubKey gives Nothing for each.
        Assert.Null(Registry.LocalMachine.OpenSubKey(addinKey))
        Assert.Null(Registry.CurrentUser.OpenSubKey(startupKey))
    End Sub

    <Fact>
    Sub UnsupportedRevisionIsRefusedWithOneMessageIn30Seconds()
        ' Opened for each write: under Mono, the add-in's Close of the key ends every other open copy.
        Dim secondsAgo As Action(Of Integer) = Sub(s)
                                                   Using stamp As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\CKIT\BTKIT0010100SWCK2010")
                                                       ' Quoting the separators keeps them as / and :
                                                       ' whatever the current culture's date and time
                                                       ' separators are.
                                                       stamp.SetValue("99", Format(Now.AddSeconds(-s), "yyyy'/'MM'/'dd HH':'mm':'ss"))
                                                   End Using
                                               End Sub
        Try
            Environment.SetEnvironmentVariable("SLDWORKS_REVISION", "33.0.0")
            ' A stamp 40 seconds old lets the refusal show as exactly one box naming
            ' SolidWorks2025 for revision 33. At 5 seconds a fresh add-in and application show
            ' none, so the silence comes from the stamp's age and not from instance state. At 31
            ' seconds, just past the 30, revision 29 shows its own single box.
            secondsAgo(40)
            Assert.Contains("SolidWorks2025は、未対応バージョンのため", Assert.Single(Connect(addin, app)))
            secondsAgo(5)
            Assert.Empty(Connect(New SwAddin(), New SldWorks()))
            Environment.SetEnvironmentVariable("SLDWORKS_REVISION", "29.0.0")
            secondsAgo(31)
            Assert.EndsWith("対応版です。" & vbCr & vbCr & "未対応バージョンのため、組込を中止します。", Assert.Single(Connect(New SwAddin(), New SldWorks())))
        Finally
            ' Setting Nothing removes the variable, so later tests see no revision whatever the
            ' assertions above did.
            Environment.SetEnvironmentVariable("SLDWORKS_REVISION", Nothing)
        End Try
    End Sub

    <Fact>
    Sub LicenceIsRefusedAtConnectAndAtReplaceModel()
        Assert.Equal({LicenceRefused}, Connect(addin, app))
        ' A refused licence must leave the drawing frame without the ﾕｰﾃｨﾘﾃｨ submenu, and a later
        ' ReplaceModel shows only its own refusal.
        Assert.Equal(0, app.Frame.GetSubMenuCount(swDocumentTypes_e.swDocDRAWING, "ﾕｰﾃｨﾘﾃｨ"))
        Assert.Equal({ReplaceRefused}, Answering(AddressOf addin.ReplaceModel))
    End Sub

    <Fact>
    Sub ReplaceModelIsEnabledOnlyOnADrawing()
        Connect(addin, app)
        ' ReplaceModelEnable answers 0 with no document and with a part active, and 1 only once a
        ' drawing is the active document.
        Assert.Equal(0, addin.ReplaceModelEnable())
        Open(app, "Plate.sldprt")
        Assert.Equal(0, addin.ReplaceModelEnable())
        Open(app, "Top.slddrw")
        Assert.Equal(1, addin.ReplaceModelEnable())
    End Sub

    <Fact>
    Sub OpenedDocumentsAreAttachedAndClosedOnesDetached()
        Open(app, "Plate.sldprt")
        Connect(addin, app)
        ' What ConnectToSW goes on to do once the licence is had.
        addin.AttachEventHandlers()
        ' The part opened before attaching is picked up as the single entry; opening Top.slddrw
        ' adds six more, and closing each document removes exactly the entries it added.
        Assert.Single(addin.OpenDocumentsTable)
        Open(app, "Top.slddrw")
        Assert.Equal(7, addin.OpenDocumentsTable.Count)
        app.CloseDoc("Top.slddrw")
        Assert.Single(addin.OpenDocumentsTable)
        app.CloseDoc("Plate.sldprt")
        Assert.Empty(addin.OpenDocumentsTable)
    End Sub

    <Fact>
    Sub DisconnectTakesDownTheCommandGroupAndDetachesEveryDocumentAndTheEvents()
        Connect(addin, app)
        addin.AttachEventHandlers()
        addin.AddCommandMgr()
        Open(app, "Top.slddrw")
        ' After DisconnectFromSW the NorraVik menu is gone and every entry is detached, and the
        ' part opened afterwards stays out of the table, so opening documents is no longer
        ' handled.
        Assert.True(addin.DisconnectFromSW())
        Assert.Empty(app.Frame.GetSubMenus(swDocumentTypes_e.swDocNONE, "NorraVik"))
        Assert.Empty(addin.OpenDocumentsTable)
        Open(app, "Plate.sldprt")
        Assert.Empty(addin.OpenDocumentsTable)
    End Sub

    <Fact>
    Sub CommandGroupPutsUpTheReplaceCommandAndTakesItDown()
        Connect(addin, app)
        addin.AddCommandMgr()
        Assert.Equal({"図面構成部品置換"}, app.Frame.GetSubMenus(swDocumentTypes_e.swDocNONE, "NorraVik"))
        Open(app, "Top.slddrw")
        ' ClickMenuItem addresses the item as item@menu; with the licence refused, the click
        ' reaches ReplaceModel and shows its refusal.
        Assert.Equal({ReplaceRefused}, Answering(Sub() app.ClickMenuItem("図面構成部品置換@NorraVik")))
        addin.RemoveCommandMgr()
        Assert.Empty(app.Frame.GetSubMenus(swDocumentTypes_e.swDocNONE, "NorraVik"))
    End Sub

    <Fact>
    Sub CompareIDsIgnoresOrderAndCountsDuplicates()
        ' Same values in any order match, a duplicate the other side lacks does not, and one
        ' differing value does not.
        Assert.True(addin.CompareIDs({2, 0}, {0, 2}))
        Assert.False(addin.CompareIDs({0, 0}, {0}))
        Assert.False(addin.CompareIDs({0, 1}, {0, 2}))
    End Sub
End Class
