' Stand-in for the SolidWorks documents, views and components (SolidWorks.Interop.sldworks),
' read from the plain-text model files described in the README. Selections and replacements are
' kept in memory; nothing is drawn or saved.
Imports SolidWorks.Interop.swconst

Namespace SolidWorks.Interop.sldworks

    Public Class ModelDoc2
        Public Event DestroyNotify2(ByVal destroyType As Integer)

        Friend App As SldWorks
        Friend FullName As String
        ' The document's window while it is open.
        Friend Window As ModelView
        Friend Selected As Object
        Friend ReadOnly Configurations As New List(Of String)
        Private ReadOnly docType As swDocumentTypes_e

        Friend Sub New(ByVal docType As swDocumentTypes_e)
            Me.docType = docType
        End Sub

        ' One tab-separated line of the model file; load reads a referenced file.
        Friend Overridable Sub ReadLine(ByVal fields() As String, ByVal load As Func(Of String, ModelDoc2))
            If fields(0) = "configuration" Then Configurations.Add(fields(1))
        End Sub

        Friend Overridable Function References() As IEnumerable(Of ModelDoc2)
            Return New ModelDoc2() {}
        End Function

        Friend Overridable Function FindSelectable(ByVal name As String, ByVal type As String) As Object
            Return Nothing
        End Function

        Friend ReadOnly Property BaseName As String
            Get
                Return Path.GetFileNameWithoutExtension(FullName)
            End Get
        End Property

        Friend Sub Destroy()
            RaiseEvent DestroyNotify2(0)
        End Sub

        Public Shadows Function [GetType]() As Integer
            Return docType
        End Function

        Public Function GetTitle() As String
            Return Path.GetFileName(FullName)
        End Function

        Public Function GetPathName() As String
            Return FullName
        End Function

        Public Function GetNext() As Object
            Dim index As Integer = App.Docs.IndexOf(Me)
            Return If(index >= 0 AndAlso index + 1 < App.Docs.Count, App.Docs(index + 1), Nothing)
        End Function

        Public ReadOnly Property Extension As New ModelDocExtension(Me)
        Public ReadOnly Property SelectionManager As New SelectionMgr(Me)

        Public Sub ClearSelection()
            Selected = Nothing
        End Sub

        ''' <summary>
        ''' Returns True without rebuilding anything, unlike SolidWorks, whose EditRebuild3 rebuilds
        ''' the features of the model that need it and reports whether that rebuild succeeded.
        ''' </summary>
        Public Function EditRebuild3() As Boolean
            Return True
        End Function

        ' No renderer: zooming and redrawing draw nothing.
        Public Sub ViewZoomtofit2()
        End Sub

        Public Sub GraphicsRedraw2()
        End Sub

        Public ReadOnly Property ActiveView As Object
            Get
                Return Window
            End Get
        End Property

        Public Function GetFirstModelView() As Object
            Return Window
        End Function
    End Class

    Public Class PartDoc
        Inherits ModelDoc2

        Friend Sub New()
            MyBase.New(swDocumentTypes_e.swDocPART)
        End Sub
    End Class

    Public Class AssemblyDoc
        Inherits ModelDoc2

        Friend ReadOnly Components As New List(Of Component2)

        Friend Sub New()
            MyBase.New(swDocumentTypes_e.swDocASSEMBLY)
        End Sub

        Friend Overrides Sub ReadLine(ByVal fields() As String, ByVal load As Func(Of String, ModelDoc2))
            If fields(0) = "component" Then
                Components.Add(New Component2(fields(1), load(fields(2)), fields(3), fields(1) & "@" & BaseName) With {.Suppressed = fields.Length > 4 AndAlso fields(4) = "suppressed"})
            Else
                MyBase.ReadLine(fields, load)
            End If
        End Sub

        Friend Overrides Function References() As IEnumerable(Of ModelDoc2)
            Return Components.Select(Function(c) c.Doc)
        End Function

        Friend Overrides Function FindSelectable(ByVal name As String, ByVal type As String) As Object
            If type <> "COMPONENT" Then Return Nothing
            Return Components.Find(Function(c) String.Equals(c.GetSelectByIDString(), name, StringComparison.OrdinalIgnoreCase))
        End Function

        ' Replaces the selected component (with replaceAllInstance every component of this
        ' assembly using its file), naming each after the new file with the lowest free number.
        Public Function ReplaceComponents(ByVal fileName As String, ByVal configName As String, ByVal replaceAllInstance As Boolean, ByVal useConfigChoice As Boolean) As Boolean
            Dim target As Component2 = TryCast(Selected, Component2)
            If target Is Nothing Then Return False
            Dim newDoc As ModelDoc2
            Try
                newDoc = App.Open(fileName)
            Catch ex As Exception
                Return False
            End Try
            Dim oldDoc As ModelDoc2 = target.Doc
            For Each c As Component2 In Components.Where(Function(o) o Is target OrElse (replaceAllInstance AndAlso o.Doc Is oldDoc)).ToList()
                Dim number As Integer = 1
                While Components.Any(Function(o) o IsNot c AndAlso o.Name2 = newDoc.BaseName & "-" & number)
                    number += 1
                End While
                c.Name = newDoc.BaseName & "-" & number
                c.Doc = newDoc
                c.Configuration = If(configName = "", newDoc.Configurations.FirstOrDefault(), configName)
                c.SelectBy = c.Name & "@" & BaseName
            Next
            Return True
        End Function
    End Class

    Public Class DrawingDoc
        Inherits ModelDoc2

        ' The sheet first (as a view of type swDrawingSheet), then the views in file order.
        Friend ReadOnly Views As New List(Of View)
        Private ReadOnly sheet As New Sheet()
        Private currentView As View

        Friend Sub New()
            MyBase.New(swDocumentTypes_e.swDocDRAWING)
        End Sub

        Friend Overrides Sub ReadLine(ByVal fields() As String, ByVal load As Func(Of String, ModelDoc2))
            Select Case fields(0)
                Case "sheet"
                    Views.Add(New View(Me, fields(1), swDrawingViewTypes_e.swDrawingSheet, Nothing, ""))
                Case "view"
                    Views.Add(New View(Me, fields(1), [Enum].Parse(GetType(swDrawingViewTypes_e), fields(2)), load(fields(3)), fields(4)))
            End Select
        End Sub

        Friend Overrides Function References() As IEnumerable(Of ModelDoc2)
            Return Views.Where(Function(v) v.Model IsNot Nothing).Select(Function(v) v.Model)
        End Function

        Friend Overrides Function FindSelectable(ByVal name As String, ByVal type As String) As Object
            Dim isSheet As Boolean = (type = "SHEET")
            If Not isSheet AndAlso type <> "DRAWINGVIEW" Then Return Nothing
            Return Views.Find(Function(v) v.GetName2() = name AndAlso (v.Type = swDrawingViewTypes_e.swDrawingSheet) = isSheet)
        End Function

        ''' <summary>
        ''' Every call returns the same empty Sheet, whichever sheet was activated, unlike
        ''' SolidWorks, which returns the sheet that is currently active.
        ''' </summary>
        Public Function GetCurrentSheet() As Object
            Return sheet
        End Function

        Public Function GetFirstView() As Object
            Return Views.FirstOrDefault()
        End Function

        Public ReadOnly Property ActiveDrawingView As Object
            Get
                Return currentView
            End Get
        End Property

        Public Function ActivateView(ByVal name As String) As Boolean
            Dim view As View = DirectCast(FindSelectable(name, "DRAWINGVIEW"), View)
            If view Is Nothing Then Return False
            currentView = view
            Return True
        End Function

        ''' <summary>
        ''' Only reports whether a sheet of that name exists and leaves the current sheet as it was,
        ''' unlike SolidWorks, where ActivateSheet makes the named sheet the active one.
        ''' </summary>
        Public Function ActivateSheet(ByVal name As String) As Boolean
            Return FindSelectable(name, "SHEET") IsNot Nothing
        End Function
    End Class

    Public Class Sheet
    End Class

    Public Class ModelDocExtension
        Private ReadOnly doc As ModelDoc2

        Friend Sub New(ByVal doc As ModelDoc2)
            Me.doc = doc
        End Sub

        ' Selects a sheet or drawing view by name, or a component by "Instance-1@Assembly".
        Public Function SelectByID2(ByVal name As String, ByVal type As String, ByVal x As Double, ByVal y As Double, ByVal z As Double, ByVal append As Boolean, ByVal mark As Integer, ByVal callout As Object, ByVal selectOption As Integer) As Boolean
            ' The coordinates, append, mark, callout and selectOption are ignored, and a
            ' successful selection replaces the one object held, unlike SolidWorks, where append
            ' adds the entity to the current selection set instead of clearing it first.
            Dim found As Object = doc.FindSelectable(name, type)
            If found Is Nothing Then Return False
            doc.Selected = found
            Return True
        End Function
    End Class

    Public Class SelectionMgr
        Private ReadOnly doc As ModelDoc2

        Friend Sub New(ByVal doc As ModelDoc2)
            Me.doc = doc
        End Sub

        ''' <summary>
        ''' The index is ignored and the single held object comes back, unlike SolidWorks, where the
        ''' index, counted from 1, picks one of possibly several selected objects.
        ''' </summary>
        Public Function GetSelectedObject5(ByVal index As Integer) As Object
            Return doc.Selected
        End Function
    End Class

    ' A document's window.
    Public Class ModelView
        Public Event DestroyNotify2(ByVal destroyType As Integer)
        Public FrameState As Integer

        Friend Sub Destroy()
            RaiseEvent DestroyNotify2(0)
        End Sub

        ' A document has one window here.
        Public Function GetNext() As Object
            Return Nothing
        End Function
    End Class

    Public Class View
        Private ReadOnly drawing As DrawingDoc
        Private ReadOnly name As String
        Friend ReadOnly Model As ModelDoc2
        Friend ReadOnly Configuration As String

        Friend Sub New(ByVal drawing As DrawingDoc, ByVal name As String, ByVal type As Integer, ByVal model As ModelDoc2, ByVal configuration As String)
            Me.drawing = drawing
            Me.name = name
            Me.Type = type
            Me.Model = model
            Me.Configuration = configuration
        End Sub

        Public ReadOnly Property Type As Integer

        Public Function GetName2() As String
            Return name
        End Function

        Public Function GetNextView() As Object
            Dim index As Integer = drawing.Views.IndexOf(Me) + 1
            Return If(index < drawing.Views.Count, drawing.Views(index), Nothing)
        End Function

        Public ReadOnly Property ReferencedDocument As ModelDoc2
            Get
                Return Model
            End Get
        End Property

        Public ReadOnly Property ReferencedConfiguration As String
            Get
                Return Configuration
            End Get
        End Property

        ' An assembly view's root is the assembly itself; a part view's has no component.
        Public ReadOnly Property RootDrawingComponent As DrawingComponent
            Get
                Return New DrawingComponent(Me, If(TypeOf Model Is AssemblyDoc, New Component2(Model.BaseName, Model, Configuration, ""), Nothing))
            End Get
        End Property
    End Class

    Public Class DrawingComponent
        Friend Sub New(ByVal view As View, ByVal component As Component2)
            Me.View = view
            Me.Component = component
        End Sub

        Public ReadOnly Property View As View
        Public ReadOnly Property Component As Component2

        Public ReadOnly Property Name As String
            Get
                Return If(Component Is Nothing, View.Model.BaseName, Component.Name2)
            End Get
        End Property

        ' The components of an assembly as it is now, named from the view's root down (a suppressed
        ' one has no component); Nothing for a part.
        Public Function GetChildren() As Object
            Dim assembly As AssemblyDoc = TryCast(Component?.Doc, AssemblyDoc)
            If assembly Is Nothing Then Return Nothing
            Dim isRoot As Boolean = (Component.GetSelectByIDString() = "")
            Return assembly.Components.Select(Function(c) New DrawingComponent(View, If(c.Suppressed, Nothing, New Component2(
                If(isRoot, "", Component.Name2 & "/") & c.Name2, c.Doc, c.Configuration,
                If(isRoot, "", Component.GetSelectByIDString() & "/") & c.GetSelectByIDString())))).ToArray()
        End Function
    End Class

    Public Class Component2
        Friend Name, Configuration, SelectBy As String
        Friend Doc As ModelDoc2
        Friend Suppressed As Boolean

        Friend Sub New(ByVal name As String, ByVal doc As ModelDoc2, ByVal configuration As String, ByVal selectBy As String)
            Me.Name = name
            Me.Doc = doc
            Me.Configuration = configuration
            Me.SelectBy = selectBy
        End Sub

        Public ReadOnly Property Name2 As String
            Get
                Return Name
            End Get
        End Property

        Public ReadOnly Property ReferencedConfiguration As String
            Get
                Return Configuration
            End Get
        End Property

        Public Function GetPathName() As String
            Return Doc.GetPathName()
        End Function

        Public Function GetSelectByIDString() As String
            Return SelectBy
        End Function
    End Class

End Namespace
