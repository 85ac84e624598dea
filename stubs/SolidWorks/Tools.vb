' Stand-in for the SolidWorks API's constants, the add-in interface and the add-in tools
' (SolidWorks.Interop.swconst, .swpublished, SolidWorksTools): only what NorraVik uses.

Namespace SolidWorks.Interop.swconst
    Public Enum swDocumentTypes_e
        swDocNONE = 0
        swDocPART = 1
        swDocASSEMBLY = 2
        swDocDRAWING = 3
    End Enum

    Public Enum swDrawingViewTypes_e
        swDrawingSheet = 1
        swDrawingSectionView
        swDrawingDetailView
        swDrawingProjectedView
        swDrawingAuxiliaryView
        swDrawingStandardView
        swDrawingNamedView
        swDrawingRelativeView
        swDrawingDetachedView
        swDrawingAlternatePositionView
    End Enum

    Public Enum swCommandItemType_e
        swMenuItem = 1
        swToolbarItem = 2
    End Enum

    Public Enum swSelectOption_e
        swSelectOptionDefault = 0
    End Enum

    Public Enum swOpenDocOptions_e
        swOpenDocOptions_Silent = 1
    End Enum

    Public Enum swWindowState_e
        swWindowMaximized = 2
    End Enum
End Namespace

Namespace SolidWorks.Interop.swpublished
    Public Interface SwAddin
        Function ConnectToSW(ByVal ThisSW As Object, ByVal Cookie As Integer) As Boolean
        Function DisconnectFromSW() As Boolean
    End Interface
End Namespace

Namespace SolidWorksTools
    <AttributeUsage(AttributeTargets.Class)>
    Public Class SwAddinAttribute
        Inherits Attribute
        Public Property Description As String
        Public Property Title As String
        Public Property LoadAtStartup As Boolean
    End Class
End Namespace

Namespace SolidWorksTools.File
    ' Holds the add-in's toolbar bitmaps in the host; there is nothing to hold here.
    Public Class BitmapHandler
        Implements IDisposable

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class
End Namespace
