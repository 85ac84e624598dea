' The host example: does SolidWorks' part in starting NorraVik on the SolidWorks stand-in, and
' no more. Arguments: a drawing to open after start-up, and a menu item ("item@menu") to click.
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst

Module Program
    Sub Main(ByVal args() As String)
        Dim app As New SldWorks()
        Dim addin As New NorraVik.SwAddin()
        Dim loaded As Boolean = addin.ConnectToSW(app, 1)
        Console.WriteLine("NorraVik loaded: " & loaded)
        If args.Length > 0 Then
            Dim errors, warnings As Integer
            Dim doc As ModelDoc2 = app.OpenDoc6(args(0), swDocumentTypes_e.swDocDRAWING, 0, "", errors, warnings)
            Console.WriteLine(If(doc Is Nothing, "Could not open " & args(0) & " (error " & errors & ")", "Opened " & doc.GetTitle()))
        End If
        If loaded AndAlso args.Length > 1 Then
            Console.WriteLine("Clicked " & args(1) & ": " & app.ClickMenuItem(args(1)))
        End If
        If loaded Then addin.DisconnectFromSW()
    End Sub
End Module
