''' <summary>
''' Keeps one tree window of status texts, created on first use, where each text becomes a node
''' under its status group; _Bledy_Obsluga_Komunikatow_Catch sends caught errors here under Błędy.
''' </summary>
Public Module Module_Form_StatusTree
    Public Form_StatusTree As Form
    Public TV_Status As JK_TreeView

    ' Dodaje tekst jako węzeł pod grupą swojego statusu; _Poziom_Wezla Wszystko_2 wcina go o poziom
    ' pod ostatni węzeł grupy, _Rozwin rozwija grupę, _Tlo_ koloruje węzeł.
    Public Sub Form_StatusTree_Opis_AddNew(ByVal _Status As JK_TreeView._TN_Status, ByVal _Tekst As String, ByVal _Poziom_Wezla As JK_TreeView._TN_Poziom,
                                           ByVal _Indeks As Integer, ByVal _Obraz As _TN_Image, ByVal _Rozwin As Boolean, ByVal _Tlo_ As _Tlo, ByVal _Poziom_Widoku As JK_TreeView._TN_Poziom)
        ' A closed window is disposed, so closing it and adding again starts a new, empty tree.
        If Form_StatusTree Is Nothing OrElse Form_StatusTree.IsDisposed Then
            Form_StatusTree = New Form With {.Text = "Status - drzewo", .Size = New Size(600, 400)}
            TV_Status = New JK_TreeView With {.Dock = DockStyle.Fill}
            Form_StatusTree.Controls.Add(TV_Status)
        End If
        Dim grupa As TreeNode = TV_Status.Grupa(_Status)
        ' When the group has no node yet, Wszystko_2 falls back to adding directly under the
        ' group.
        If _Poziom_Wezla = JK_TreeView._TN_Poziom.Wszystko_2 AndAlso grupa.Nodes.Count > 0 Then grupa = grupa.LastNode
        ' The color code is stripped as in the status window; the image choice is kept only as its
        ' enum name in ToolTipText, e.g. "blad".
        grupa.Nodes.Add(New TreeNode(Bez_Koloru(_Tekst)) With {.BackColor = Kolor_Tla(_Tlo_), .ToolTipText = _Obraz.ToString})
        If _Rozwin Then grupa.Expand()
        Form_StatusTree.Show()
    End Sub
End Module
