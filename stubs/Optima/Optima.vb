' Zastępnik (stand-in) API COM systemu Optima, którego tu nie ma: tylko to, co wołają program i biblioteka.
' Dane firmy to plik DataSet XML wskazany zmienną środowiskową JK_DANE (kopia robocza, nie plik z repozytorium).

Namespace Global.CDNBase

    Public Module Dane_Firmy
        Public Function Plik() As String
            Plik = Environment.GetEnvironmentVariable("JK_DANE")
            If Plik = "" Then Throw New Exception("Nie ustawiono zmiennej JK_DANE (plik danych firmy).")
        End Function

        Public Function Wczytaj() As DataSet
            Wczytaj = New DataSet
            Wczytaj.ReadXml(Plik(), XmlReadMode.ReadSchema)
        End Function
    End Module

    Public Class Application
        ' Logowanie udaje się tylko do firmy z listy firm w danych.
        Public Function Login(ByVal _Operator As String, ByVal _Haslo As String, ByVal _Firma As String) As Login
            ' Operator and password are not checked in this stub; only the company must be listed
            ' in Firmy, whereas Optima verifies the operator's credentials.
            If Wczytaj().Tables("Firmy").Select("Firma = '" & _Firma.Replace("'", "''") & "'").Length = 0 Then
                Throw New Exception("Nie można zalogować do firmy: " & _Firma)
            End If
            Return New Login With {.Firma = _Firma, .Operator = _Operator}
        End Function
    End Class

    Public Class Login
        Public Firma As String
        Public [Operator] As String

        Public Function CreateSession() As Sesja
            Return New Sesja
        End Function
    End Class

    Public Class Sesja
        Friend Dane As DataSet = Wczytaj()
        Friend Nowe_Kontrahenci As New List(Of CDNHeal.Kontrahent)
        Friend Nowe_VAT As New List(Of CDNRVAT.VAT)

        ' "CDN.RejestryVat", "CDN.Kontrahenci", "CDN.FormyPlatnosci", "CDN.Waluty"
        Public Function CreateObject(ByVal nazwa As String) As Kolekcja
            Return New Kolekcja With {.Sesja = Me, .Nazwa = nazwa.Replace("CDN.", "")}
        End Function

        ''' <summary>
        ''' Writes the session's new contractors and VAT records into the DataSet and rewrites the
        ''' whole JK_DANE file in place of Optima's own database; objects added but never saved are
        ''' lost with the session.
        ''' </summary>
        Public Sub Save()
            For Each k In Nowe_Kontrahenci
                Dane.Tables("Kontrahenci").Rows.Add(Dane.Tables("Kontrahenci").Rows.Count + 1, k.Kod, k.Nazwa1, k.Nip, k.NipE, k.Adres, k.KodPocztowy, k.Miasto, k.Ulica, k.Telefon, k.Email, k.Kraj, k.Finalny)
            Next
            For Each v In Nowe_VAT
                Dim id As Integer = Dane.Tables("VatNag").Rows.Count + 1
                Dane.Tables("VatNag").Rows.Add(id, v.Rejestr, v.Dokument, v.Typ, v.DataZap, v.DataOpe, v.DataWys, v.Podmiot?.Nazwa1, v.Podmiot?.Nip, v.NipE, v.Waluta?.Symbol, v.FormaPlatnosci?.Nazwa, v.Korekta)
                For Each el In v.Elementy
                    Dane.Tables("VatTab").Rows.Add(id, el.Stawka, el.Netto, el.VAT)
                Next
                For Each atr In v.Atrybuty
                    Dane.Tables("VatAtrybuty").Rows.Add(id, atr.DeAID, atr.WartoscTxt)
                Next
            Next
            Nowe_Kontrahenci.Clear()
            Nowe_VAT.Clear()
            Dane.WriteXml(Plik(), XmlWriteMode.WriteSchema)
        End Sub
    End Class

    Public Class Kolekcja
        Friend Sesja As Sesja
        Friend Nazwa As String

        Public Function AddNew() As Object
            If Nazwa = "RejestryVat" Then
                Dim v As New CDNRVAT.VAT With {.Sesja = Sesja}
                Sesja.Nowe_VAT.Add(v)
                Return v
            End If
            Dim k As New CDNHeal.Kontrahent
            Sesja.Nowe_Kontrahenci.Add(k)
            Return k
        End Function

        ' Filtr jak w programie (np. Knt_Nip='…'); brak obiektu kończy się wyjątkiem.
        Public Function Item(ByVal filtr As String) As Object
            Dim wiersze As DataRow() = Sesja.Dane.Tables(Nazwa).Select(filtr)
            If wiersze.Length = 0 Then Throw New Exception("Nie znaleziono obiektu (" & Nazwa & "): " & filtr)
            Select Case Nazwa
                Case "Kontrahenci" : Return New CDNHeal.Kontrahent(wiersze(0))
                Case "FormyPlatnosci" : Return New CDNHeal.FormaPlatnosci With {.Nazwa = wiersze(0)("FPl_Nazwa")}
                Case Else : Return New CDNHeal.Waluta With {.Symbol = wiersze(0)("WNa_Symbol")}
            End Select
        End Function
    End Class

End Namespace

Namespace Global.CDNHeal

    Public Class Kontrahent
        Public ReadOnly PodmiotTyp As Integer = 1
        Public Kod, Nazwa1, Nazwa2, Nazwa3, Nip, NipE, Adres, Adres2, KodPocztowy, Miasto, Ulica, Telefon, Email, Kraj As String
        Public Finalny As Boolean

        Public Sub New()
        End Sub

        Friend Sub New(ByVal w As DataRow)
            Kod = w("Knt_Kod") : Nazwa1 = w("Knt_Nazwa1") & "" : Nip = w("Knt_Nip") & "" : NipE = w("Knt_NipE") & ""
        End Sub
    End Class

    Public Class FormaPlatnosci
        Public Nazwa As String
    End Class

    Public Class Waluta
        Public Symbol As String
    End Class

End Namespace

Namespace Global.CDNRVAT

    Public Class VAT
        Friend Sesja As CDNBase.Sesja
        Public Podmiot As CDNHeal.Kontrahent
        Public PodmiotTyp, JPK_FA, Typ, Korekta As Integer
        Public NipE, Dokument, Rejestr As String
        Public DataZap, DataOpe, DataWys As Date
        Public FormaPlatnosci As CDNHeal.FormaPlatnosci
        Public Waluta, WalutaDoVAT As CDNHeal.Waluta
        Public ReadOnly Elementy As New VATElementy
        Public ReadOnly Atrybuty As New AtrybutyVAT With {.Wlasciciel = Me}

        ' Elementy dodaje się po zmianie waluty, więc nie ma czego przeliczać.
        Public Sub PrzeliczPoZmianieWaluty(ByVal _Pole As String)
        End Sub

        ' Identyfikatory zapisanych dokumentów z tym samym rejestrem, numerem i NIP-em kontrahenta albo "".
        Public Function SprawdzDuplikatVATEx() As String
            Dim Id As New List(Of String)
            For Each w As DataRow In Sesja.Dane.Tables("VatNag").Select("VaN_Rejestr = '" & Rejestr.Replace("'", "''") & "' AND VaN_Dokument = '" & Dokument.Replace("'", "''") & "' AND VaN_KntNip = '" & (Podmiot?.Nip & "").Replace("'", "''") & "'")
                Id.Add(w("VaN_VaNID"))
            Next
            Return String.Join(",", Id)
        End Function
    End Class

    Public Class VATElement
        Public Stawka, Netto, VAT As Double
        Public Flaga, Odliczenia, RodzajZakupu As Integer
    End Class

    Public Class VATElementy
        Inherits List(Of VATElement)

        Public Function AddNew() As VATElement
            AddNew = New VATElement
            Add(AddNew)
        End Function
    End Class

    Public Class AtrybutVATClass
        Friend Lista As AtrybutyVAT
        Private _DeAID As Integer
        Public WartoscTxt As String

        ' Identyfikator spoza definicji atrybutów: wyjątek, a atrybut wypada z dokumentu.
        Public Property DeAID As Integer
            Get
                Return _DeAID
            End Get
            Set(ByVal value As Integer)
                If Lista.Wlasciciel.Sesja.Dane.Tables("DefAtrybuty").Select("DeA_DeAId = " & value).Length = 0 Then
                    Lista.Remove(Me)
                    Throw New Exception("Brak definicji atrybutu o Id " & value)
                End If
                _DeAID = value
            End Set
        End Property
    End Class

    Public Class AtrybutyVAT
        Inherits List(Of AtrybutVATClass)
        Friend Wlasciciel As VAT

        Public Function AddNew() As AtrybutVATClass
            AddNew = New AtrybutVATClass With {.Lista = Me}
            Add(AddNew)
        End Function
    End Class

End Namespace
