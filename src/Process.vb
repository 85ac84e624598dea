''' <summary>
''' How many running processes have the name: Form6 opens only while exactly one SolidWorks runs.
''' </summary>
Public Class Process
    Public Shared Function ProcessStop(ByVal name As String) As Integer
        Return System.Diagnostics.Process.GetProcessesByName(name).Length
    End Function
End Class
