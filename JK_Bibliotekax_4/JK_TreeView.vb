' Drzewo opisów: węzeł grupy na każdy status, pod nim dopisane teksty.
Public Class JK_TreeView
    Inherits TreeView

    Public Enum _TN_Status
        Bledy
        Informacje
    End Enum

    Public Enum _TN_Poziom
        Wszystko
        Wszystko_2
    End Enum

    Public Function Grupa(ByVal _Status As _TN_Status) As TreeNode
        Dim nazwa As String = IIf(_Status = _TN_Status.Bledy, "Błędy", "Informacje")
        If Not Nodes.ContainsKey(nazwa) Then Nodes.Add(nazwa, nazwa)
        Return Nodes(nazwa)
    End Function
End Class
