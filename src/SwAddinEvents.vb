Imports SolidWorks.Interop.sldworks

Partial Public Class SwAddin
    ' The host's events are Subs and the handlers are Functions, so every AddressOf would make a
    ' new delegate: these are made once, so that DetachSWEvents removes the ones that were added.
    Private ReadOnly onActiveDocChange As SldWorks.ActiveDocChangeNotifyEventHandler = AddressOf SldWorks_ActiveDocChangeNotify
    Private ReadOnly onDocumentLoad As SldWorks.DocumentLoadNotify2EventHandler = AddressOf SldWorks_DocumentLoadNotify2
    Private ReadOnly onFileNew As SldWorks.FileNewNotify2EventHandler = AddressOf SldWorks_FileNewNotify2
    Private ReadOnly onActiveModelDocChange As SldWorks.ActiveModelDocChangeNotifyEventHandler = AddressOf SldWorks_ActiveModelDocChangeNotify
    Private ReadOnly onFileOpenPost As SldWorks.FileOpenPostNotifyEventHandler = AddressOf SldWorks_FileOpenPostNotify

    Public Sub AttachSWEvents()
        AddHandler iSwApp.ActiveDocChangeNotify, onActiveDocChange
        AddHandler iSwApp.DocumentLoadNotify2, onDocumentLoad
        AddHandler iSwApp.FileNewNotify2, onFileNew
        AddHandler iSwApp.ActiveModelDocChangeNotify, onActiveModelDocChange
        AddHandler iSwApp.FileOpenPostNotify, onFileOpenPost
    End Sub

    Public Sub DetachSWEvents()
        RemoveHandler iSwApp.ActiveDocChangeNotify, onActiveDocChange
        RemoveHandler iSwApp.DocumentLoadNotify2, onDocumentLoad
        RemoveHandler iSwApp.FileNewNotify2, onFileNew
        RemoveHandler iSwApp.ActiveModelDocChangeNotify, onActiveModelDocChange
        RemoveHandler iSwApp.FileOpenPostNotify, onFileOpenPost
    End Sub
End Class
