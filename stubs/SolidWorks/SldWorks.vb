' Stand-in for the SolidWorks application (SolidWorks.Interop.sldworks.SldWorks): the CAD system
' can't be had and is not rebuilt. It loads the plain-text model files described in the README,
' keeps the loaded documents, their windows and the menus, and draws nothing. Visual Basic can't
' declare events whose delegates return a value, so the events here are Subs.
Imports SolidWorks.Interop.swconst

Namespace SolidWorks.Interop.sldworks

    Public Class SldWorks
        Public Event ActiveDocChangeNotify()
        Public Event ActiveModelDocChangeNotify()
        Public Event DocumentLoadNotify2(ByVal docTitle As String, ByVal docPath As String)
        Public Event FileNewNotify2(ByVal newDoc As Object, ByVal docType As Integer, ByVal templateName As String)
        Public Event FileOpenPostNotify(ByVal fileName As String)

        ' A test may answer the file dialog of GetOpenFileName here instead of a user.
        Public AnswerOpenFile As Func(Of OpenFileDialog, DialogResult)

        Friend ReadOnly Docs As New List(Of ModelDoc2)
        ' The documents with an open window, the active one last.
        Private ReadOnly windows As New List(Of ModelDoc2)
        ' Each menu item: document type, "item@menu", callback and enable method names.
        Friend ReadOnly Menus As New List(Of Tuple(Of Integer, String, String, String))
        Private callbacks As Object
        Private commandManager As ICommandManager

        Public ReadOnly Property Frame As New Frame(Me)

        Public Function RevisionNumber() As String
            ' Reads the SLDWORKS_REVISION environment variable and otherwise gives the fixed
            ' "32.0.0", unlike SolidWorks, which reports the revision of the running application.
            Dim revision As String = Environment.GetEnvironmentVariable("SLDWORKS_REVISION")
            Return If(String.IsNullOrEmpty(revision), "32.0.0", revision)
        End Function

        Public Function OpenDoc6(ByVal fileName As String, ByVal type As Integer, ByVal options As Integer, ByVal configuration As String, ByRef errors As Integer, ByRef warnings As Integer) As ModelDoc2
            ' The type, options and configuration arguments are ignored and warnings is never set,
            ' whereas SolidWorks opens the file as the given document type, with the given options
            ' and in the given configuration, and reports warnings through that argument.
            Dim doc As ModelDoc2
            Try
                doc = Open(fileName)
            Catch ex As Exception
                errors = 2
                Return Nothing
            End Try
            Activate(doc)
            RaiseEvent FileOpenPostNotify(doc.GetPathName())
            Return doc
        End Function

        ' Loads a file and the files it references, each once; raises DocumentLoadNotify2 for
        ' each newly loaded one.
        Friend Function Open(ByVal fileName As String) As ModelDoc2
            Dim loaded As New List(Of ModelDoc2)
            Dim doc As ModelDoc2 = Load(fileName, loaded)
            For Each newDoc As ModelDoc2 In loaded
                Docs.Add(newDoc)
                RaiseEvent DocumentLoadNotify2(newDoc.GetTitle(), newDoc.GetPathName())
            Next
            Return doc
        End Function

        Private Function Load(ByVal fileName As String, ByVal loaded As List(Of ModelDoc2)) As ModelDoc2
            Dim fullName As String = Path.GetFullPath(fileName)
            Dim doc As ModelDoc2 = Docs.Concat(loaded).FirstOrDefault(Function(d) String.Equals(d.GetPathName(), fullName, StringComparison.OrdinalIgnoreCase))
            If doc IsNot Nothing Then Return doc
            Select Case Path.GetExtension(fullName).ToLowerInvariant()
                Case ".sldprt" : doc = New PartDoc()
                Case ".sldasm" : doc = New AssemblyDoc()
                Case ".slddrw" : doc = New DrawingDoc()
                Case Else : Throw New IOException("Not a model file: " & fullName)
            End Select
            doc.App = Me
            doc.FullName = fullName
            loaded.Add(doc)
            For Each line As String In File.ReadAllLines(fullName)
                doc.ReadLine(line.Split(ControlChars.Tab), Function(reference) Load(Path.Combine(Path.GetDirectoryName(fullName), reference), loaded))
            Next
            Return doc
        End Function

        Public Function GetConfigurationNames(ByVal fileName As String) As String()
            Try
                Dim configurations As List(Of String) = Load(fileName, New List(Of ModelDoc2)).Configurations
                If configurations.Count > 0 Then Return configurations.ToArray()
            Catch ex As Exception
            End Try
            Return Nothing
        End Function

        Public ReadOnly Property ActiveDoc As Object
            Get
                Return windows.LastOrDefault()
            End Get
        End Property

        Public Function GetFirstDocument() As Object
            Return Docs.FirstOrDefault()
        End Function

        Private Sub Activate(ByVal doc As ModelDoc2)
            If doc.Window Is Nothing Then doc.Window = New ModelView()
            windows.Remove(doc)
            windows.Add(doc)
            RaiseEvent ActiveDocChangeNotify()
            RaiseEvent ActiveModelDocChangeNotify()
        End Sub

        ' A loaded document by file name; a folder part before "\" is ignored.
        Private Function Find(ByVal name As String) As ModelDoc2
            name = name.Substring(name.LastIndexOf("\"c) + 1)
            Return Docs.FirstOrDefault(Function(d) String.Equals(d.GetTitle(), name, StringComparison.OrdinalIgnoreCase))
        End Function

        Public Function ActivateDoc3(ByVal name As String, ByVal useUserPreferences As Boolean, ByVal options As Integer, ByRef errors As Integer) As Object
            Dim doc As ModelDoc2 = Find(name)
            If doc Is Nothing Then
                errors = 1
                Return Nothing
            End If
            Activate(doc)
            Return doc
        End Function

        Public Function ActivateDoc2(ByVal name As String, ByVal silent As Boolean, ByRef errors As Integer) As Object
            Return ActivateDoc3(name, False, 0, errors)
        End Function

        ' Closes the document's window; then every document that has no window and that no other
        ' loaded document references is unloaded.
        Public Sub CloseDoc(ByVal name As String)
            Dim doc As ModelDoc2 = Find(name)
            If doc Is Nothing OrElse doc.Window Is Nothing Then Return
            windows.Remove(doc)
            Dim window As ModelView = doc.Window
            doc.Window = Nothing
            window.Destroy()
            Do
                Dim unused As ModelDoc2 = Docs.FirstOrDefault(Function(d) d.Window Is Nothing AndAlso Not Docs.Any(Function(o) o.References().Contains(d)))
                If unused Is Nothing Then Exit Do
                Docs.Remove(unused)
                unused.Destroy()
            Loop
        End Sub

        Public Function GetOpenFileName(ByVal dialogTitle As String, ByVal initialFileName As String, ByVal fileFilter As String, ByRef openOptions As Integer, ByRef configName As String, ByRef displayName As String) As String
            Using dialog As New OpenFileDialog With {.Title = dialogTitle, .Filter = fileFilter.TrimEnd("|"c), .FileName = initialFileName}
                Dim answer As DialogResult = If(AnswerOpenFile Is Nothing, dialog.ShowDialog(), AnswerOpenFile(dialog))
                If answer <> DialogResult.OK Then Return ""
                Dim configurations() As String = GetConfigurationNames(dialog.FileName)
                configName = If(configurations Is Nothing, "", configurations(0))
                displayName = Path.GetFileName(dialog.FileName)
                Return dialog.FileName
            End Using
        End Function

        Public Function SetAddinCallbackInfo(ByVal moduleHandle As Integer, ByVal callbackObject As Object, ByVal cookie As Integer) As Boolean
            ' The module handle and cookie are ignored and a later call replaces the callback
            ' object, so every menu item calls back into the last object given, whereas SolidWorks
            ' keeps a callback object for each add-in cookie.
            callbacks = callbackObject
            Return True
        End Function

        Public Function AddMenuItem3(ByVal docType As Integer, ByVal cookie As Integer, ByVal menuItem As String, ByVal position As Integer, ByVal menuCallback As String, ByVal menuEnableMethod As String, ByVal hint As String, ByVal bitmapFileName As String) As Integer
            ' The cookie, position, hint and bitmap are ignored and items are kept in the order
            ' they were added, whereas SolidWorks places each item at the given position in its
            ' menu and shows its hint and bitmap.
            Menus.Add(Tuple.Create(docType, menuItem, menuCallback, menuEnableMethod))
            Return Menus.Count - 1
        End Function

        Public Function RemoveMenu(ByVal docType As Integer, ByVal menuItem As String, ByVal callback As String) As Boolean
            Return Menus.RemoveAll(Function(m) m.Item1 = docType AndAlso m.Item2 = menuItem) > 0
        End Function

        ' A user's click on the menu item "item@menu": the enable method by name, and unless it
        ' returns 0 the callback by name. False when there is no such item or it is disabled.
        Public Function ClickMenuItem(ByVal menuItem As String) As Boolean
            Dim item As Tuple(Of Integer, String, String, String) = Menus.Find(Function(m) m.Item2 = menuItem)
            If item Is Nothing Then Return False
            If item.Item4 <> "" AndAlso CInt(CallByName(callbacks, item.Item4, CallType.Method)) = 0 Then Return False
            CallByName(callbacks, item.Item3, CallType.Method)
            Return True
        End Function

        Public Function GetCommandManager(ByVal cookie As Integer) As ICommandManager
            If commandManager Is Nothing Then commandManager = New ICommandManager(Me, cookie)
            Return commandManager
        End Function
    End Class

    Public Class Frame
        Private ReadOnly app As SldWorks

        Friend Sub New(ByVal app As SldWorks)
            Me.app = app
        End Sub

        Public Function GetSubMenuCount(ByVal docType As Integer, ByVal menu As String) As Integer
            Return GetSubMenus(docType, menu).Length
        End Function

        Public Function GetSubMenus(ByVal docType As Integer, ByVal menu As String) As String()
            Return app.Menus.Where(Function(m) m.Item1 = docType AndAlso m.Item2.EndsWith("@" & menu)) _
                .Select(Function(m) m.Item2.Substring(0, m.Item2.Length - menu.Length - 1)).ToArray()
        End Function
    End Class

    ' In the host's API the command manager and group are interfaces; the stand-in hands out
    ' these classes under their names. Groups keep their command IDs after removal, as the host's
    ' registry does.
    Public Class ICommandManager
        Private ReadOnly app As SldWorks
        Private ReadOnly cookie As Integer
        Private ReadOnly groups As New Dictionary(Of Integer, ICommandGroup)

        Friend Sub New(ByVal app As SldWorks, ByVal cookie As Integer)
            Me.app = app
            Me.cookie = cookie
        End Sub

        Public Function CreateCommandGroup2(ByVal userID As Integer, ByVal title As String, ByVal toolTip As String, ByVal hint As String, ByVal position As Integer, ByVal ignorePreviousVersion As Boolean, ByRef errors As Integer) As ICommandGroup
            groups(userID) = New ICommandGroup(app, cookie, title)
            errors = 0
            Return groups(userID)
        End Function

        Public Function GetGroupDataFromRegistry(ByVal userID As Integer, ByRef idObject As Object) As Boolean
            If Not groups.ContainsKey(userID) Then Return False
            idObject = groups(userID).Items.Select(Function(item) CInt(item(3))).ToArray()
            Return True
        End Function

        Public Function RemoveCommandGroup(ByVal userID As Integer) As Boolean
            If Not groups.ContainsKey(userID) Then Return False
            For Each item As String() In groups(userID).Items
                app.RemoveMenu(swDocumentTypes_e.swDocNONE, item(0), "")
            Next
            Return True
        End Function
    End Class

    Public Class ICommandGroup
        Public LargeIconList, SmallIconList, LargeMainIcon, SmallMainIcon As String
        Public HasToolbar, HasMenu As Boolean
        ' Each command: "name@group title", callback, enable method and user ID.
        Friend ReadOnly Items As New List(Of String())
        Private ReadOnly app As SldWorks
        Private ReadOnly cookie As Integer
        Private ReadOnly title As String

        Friend Sub New(ByVal app As SldWorks, ByVal cookie As Integer, ByVal title As String)
            Me.app = app
            Me.cookie = cookie
            Me.title = title
        End Sub

        Public Function AddCommandItem2(ByVal name As String, ByVal position As Integer, ByVal hintString As String, ByVal toolTip As String, ByVal imageListIndex As Integer, ByVal callbackFunction As String, ByVal enableMethod As String, ByVal userID As Integer, ByVal menuTBOption As Integer) As Integer
            Items.Add({name & "@" & title, callbackFunction, enableMethod, CStr(userID)})
            Return Items.Count - 1
        End Function

        Public Sub Activate()
            ' Every command becomes a menu item for document type none through AddMenuItem3,
            ' whatever menuTBOption, HasMenu and HasToolbar say, whereas SolidWorks adds menu
            ' items and toolbar buttons only as those options ask.
            For Each item As String() In Items
                app.AddMenuItem3(swDocumentTypes_e.swDocNONE, cookie, item(0), -1, item(1), item(2), "", "")
            Next
        End Sub
    End Class

End Namespace
