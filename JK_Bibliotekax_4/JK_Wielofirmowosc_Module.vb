Public Module JK_Wielofirmowosc_Module
    ' Firmy z bazy konfiguracyjnej jako "firma;baza" w ComboBox_Bazy_Wielofirmowosc okna; wybrana ta w użyciu.
    Public Sub JK_OPT_Wielofirmowosc(ByVal _Form As Form, ByVal _Zablokuj As Boolean)
        Dim combo As ComboBox = _Form.Controls.Find("ComboBox_Bazy_Wielofirmowosc", True)(0)
        combo.Items.Clear()
        For Each r As DataRow In Tabela_Select("Firma, Baza", "cdn.Firmy", "", "Firma", False, 0).Rows
            combo.Items.Add(r("Firma") & ";" & r("Baza"))
            If r("Baza") = Connection_Baza.Database Then combo.SelectedIndex = combo.Items.Count - 1
        Next
        combo.Enabled = Not _Zablokuj
    End Sub
End Module
