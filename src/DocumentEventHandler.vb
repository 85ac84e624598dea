Imports SolidWorks.Interop.sldworks

''' <summary>
''' Keeps the events of one open document for the add-in: the document's DestroyNotify2 and that
''' of each of its model views. When the document goes, the handler detaches itself and the
''' document leaves the add-in's OpenDocumentsTable.
''' </summary>
Public Class DocumentEventHandler
    Protected iSwApp As SldWorks
    Protected userAddin As SwAddin
    Protected document As ModelDoc2
    ' Each hooked model view and the handler hooked to it.
    Protected openModelViews As New Hashtable

    Public Sub Init(ByVal sw As SldWorks, ByVal addin As SwAddin, ByVal model As ModelDoc2)
        iSwApp = sw
        userAddin = addin
        document = model
    End Sub

    Public Function AttachEventHandlers() As Boolean
        AddHandler document.DestroyNotify2, AddressOf Document_DestroyNotify2
        ConnectModelViews()
        Return True
    End Function

    Public Sub ConnectModelViews()
        Dim mView As ModelView = document.GetFirstModelView()
        While mView IsNot Nothing
            If Not openModelViews.Contains(mView) Then
                Dim closedView As ModelView = mView
                Dim handler As ModelView.DestroyNotify2EventHandler = Sub(destroyType As Integer) DetachModelView(closedView)
                AddHandler mView.DestroyNotify2, handler
                openModelViews.Add(mView, handler)
            End If
            mView = mView.GetNext()
        End While
    End Sub

    Private Sub DetachModelView(ByVal mView As ModelView)
        RemoveHandler mView.DestroyNotify2, CType(openModelViews(mView), ModelView.DestroyNotify2EventHandler)
        openModelViews.Remove(mView)
    End Sub

    Public Function DetachEventHandlers() As Boolean
        RemoveHandler document.DestroyNotify2, AddressOf Document_DestroyNotify2
        For Each mView As ModelView In New ArrayList(openModelViews.Keys)
            DetachModelView(mView)
        Next
        userAddin.DetachModelEventHandler(document)
        Return True
    End Function

    Private Sub Document_DestroyNotify2(ByVal destroyType As Integer)
        DetachEventHandlers()
    End Sub
End Class

Public Class PartEventHandler
    Inherits DocumentEventHandler
End Class

Public Class AssemblyEventHandler
    Inherits DocumentEventHandler
End Class

Public Class DrawingEventHandler
    Inherits DocumentEventHandler
End Class
