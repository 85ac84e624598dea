''' <summary>
''' The property manager page of SwAddin's field ppage, which nothing uses yet.
''' </summary>
Public Class UserPMPage
End Class
