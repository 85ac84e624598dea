' Stand-in for the maker's licence kit (Ckit, MTimeCheck) and its licence server, which can't be
' had here. It stands for a server that always refuses: no key, setting, date or argument makes
' a licence check pass.

Public Module Ckit
    ' The application object the add-in hands over at connect.
    Public swApplication As Object
    ' 1 while the add-in supplies the ｺﾚｸｼｮﾝｷｯﾄ menu items.
    Public g_AddinMenuSW As Integer

    Friend Const Refused As String = "ライセンスを取得できませんでした。"

    ' 残期間表示: the licence's remaining period.
    Public Sub Lkcheck()
        MessageBox.Show(Refused, "残期間表示", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
    End Sub

    ' ライセンス返却: return the licence.
    Public Sub Henkyaku()
        MessageBox.Show(Refused, "ライセンス返却", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
    End Sub
End Module

Public Module MTimeCheck
    Public Function LicCheck(ByVal show As Boolean) As Boolean
        If show Then MessageBox.Show(Refused, "ライセンス", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Return False
    End Function
End Module
