' Zastępnik sterownika tekstowego ACE OLE DB (dostępnego tylko w Windows); program dołącza go tylko przy budowaniu poza Windows.
Imports System.Collections.Generic
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions

Namespace Global.OleDb

    Public Class OleDbConnection
        Friend Folder As String

        Public Sub New(connectionString As String)
            Dim parametry As New Common.DbConnectionStringBuilder()
            parametry.ConnectionString = connectionString
            Dim wartosc As Object = Nothing
            If Not parametry.TryGetValue("Data Source", wartosc) Then
                Throw New Exception("W ciągu połączenia brakuje parametru Data Source.")
            End If
            Folder = wartosc
        End Sub

        ''' <summary>
        ''' Open, Close and Dispose do nothing in this stub, unlike OleDbConnection, which opens and
        ''' releases a provider connection; a wrong folder shows up only when Fill looks for the
        ''' file.
        ''' </summary>
        Public Sub Open()
        End Sub

        Public Sub Close()
        End Sub

        Public Sub Dispose()
        End Sub
    End Class

    Public Class OleDbCommand
        Friend Zapytanie As String
        Friend Polaczenie As OleDbConnection

        Public Sub New(sql As String, connection As OleDbConnection)
            Zapytanie = sql
            Polaczenie = connection
        End Sub

        Public Sub Dispose()
        End Sub
    End Class

    Public Class OleDbDataAdapter
        Private Polecenie As OleDbCommand

        Public Sub New(command As OleDbCommand)
            Polecenie = command
        End Sub

        ''' <summary>
        ''' Unlike the ACE text driver, only SELECT * from one bracketed file with optional TOP and
        ''' WHERE is accepted, WHERE is judged by DataTable.Select rules instead of SQL, and every
        ''' column comes back as String whatever type schema.ini gives it.
        ''' </summary>
        Public Function Fill(tabela As DataTable) As Integer
            ' Obsługiwana postać: SELECT [TOP n] * FROM [plik] [WHERE warunek]
            Dim zapytanie As Match = Regex.Match(Polecenie.Zapytanie,
                "^\s*SELECT\s+(?:TOP\s+(\d+)\s+)?\*\s+FROM\s+\[([^\]]+)\](?:\s+WHERE\s+(.+?))?\s*$",
                RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            If Not zapytanie.Success Then
                Throw New Exception("Nieobsługiwane zapytanie SELECT: " & Polecenie.Zapytanie)
            End If
            Dim plik As String = zapytanie.Groups(2).Value
            Dim sciezka As String = Path.Combine(Polecenie.Polaczenie.Folder, plik)
            If Not File.Exists(sciezka) Then
                Throw New Exception("Nie znaleziono pliku: " & sciezka)
            End If

            Dim nazwy As List(Of String) = CzytajNazwyKolumn(Polecenie.Polaczenie.Folder, plik)
            Dim dane As New DataTable()
            For Each nazwa As String In nazwy
                dane.Columns.Add(nazwa, GetType(String))
            Next

            ' CharacterSet=65001: plik czytany jako UTF-8; HDR=Yes: pierwszy wiersz (nagłówek) pomijany.
            Dim rekordy As List(Of List(Of String)) = PodzielCsv(File.ReadAllText(sciezka, Encoding.UTF8))
            For r As Integer = 1 To rekordy.Count - 1
                Dim pola As List(Of String) = rekordy(r)
                If pola.Count = 1 AndAlso pola(0) = "" Then Continue For
                Dim wiersz As DataRow = dane.NewRow()
                For k As Integer = 0 To Math.Min(pola.Count, nazwy.Count) - 1
                    If pola(k) <> "" Then wiersz(k) = pola(k)
                Next
                dane.Rows.Add(wiersz)
            Next

            Dim wybrane As DataRow()
            Try
                wybrane = dane.Select(zapytanie.Groups(3).Value)
            Catch ex As Exception
                Throw New Exception("Błędny warunek WHERE w zapytaniu: " & zapytanie.Groups(3).Value & " (" & ex.Message & ")")
            End Try
            Dim ile As Integer = wybrane.Length
            If zapytanie.Groups(1).Success Then ile = Math.Min(ile, CInt(zapytanie.Groups(1).Value))

            For Each nazwa As String In nazwy
                If Not tabela.Columns.Contains(nazwa) Then tabela.Columns.Add(nazwa, GetType(String))
            Next
            For i As Integer = 0 To ile - 1
                tabela.LoadDataRow(wybrane(i).ItemArray, True)
            Next
            Return ile
        End Function

        Public Sub Dispose()
        End Sub

        ' Nazwy kolumn z sekcji [plik] w schema.ini (Col1=Nazwa Text ..., Col2=..., po kolei).
        Private Shared Function CzytajNazwyKolumn(folder As String, plik As String) As List(Of String)
            Dim schemat As String = Path.Combine(folder, "schema.ini")
            If Not File.Exists(schemat) Then
                Throw New Exception("Nie znaleziono pliku schema.ini w folderze: " & folder)
            End If
            Dim nazwy As New List(Of String)
            Dim wSekcji As Boolean = False
            For Each linia As String In File.ReadAllLines(schemat, Encoding.UTF8)
                linia = linia.Trim()
                If linia.StartsWith("[") Then
                    wSekcji = String.Equals(linia, "[" & plik & "]", StringComparison.OrdinalIgnoreCase)
                    Continue For
                End If
                Dim kolumna As Match = Regex.Match(linia, "^Col\d+\s*=\s*(?:""([^""]*)""|(\S+))", RegexOptions.IgnoreCase)
                If wSekcji AndAlso kolumna.Success Then nazwy.Add(kolumna.Groups(1).Value & kolumna.Groups(2).Value)
            Next
            If nazwy.Count = 0 Then
                Throw New Exception("Plik schema.ini nie opisuje kolumn pliku: " & plik)
            End If
            Return nazwy
        End Function

        ' Pola w cudzysłowach mogą zawierać przecinki, podwojone cudzysłowy i końce wierszy.
        Private Shared Function PodzielCsv(tekst As String) As List(Of List(Of String))
            Dim rekordy As New List(Of List(Of String))
            Dim rekord As New List(Of String)
            Dim pole As New StringBuilder()
            Dim wCudzyslowie As Boolean = False
            Dim i As Integer = 0
            Do While i < tekst.Length
                Dim znak As Char = tekst(i)
                If wCudzyslowie Then
                    If znak <> ControlChars.Quote Then
                        pole.Append(znak)
                    ElseIf i + 1 < tekst.Length AndAlso tekst(i + 1) = ControlChars.Quote Then
                        pole.Append(znak)
                        i += 1
                    Else
                        wCudzyslowie = False
                    End If
                ElseIf znak = ControlChars.Quote Then
                    wCudzyslowie = True
                ElseIf znak = ","c Then
                    rekord.Add(pole.ToString())
                    pole.Clear()
                ElseIf znak = ControlChars.Cr OrElse znak = ControlChars.Lf Then
                    If znak = ControlChars.Cr AndAlso i + 1 < tekst.Length AndAlso tekst(i + 1) = ControlChars.Lf Then i += 1
                    rekord.Add(pole.ToString())
                    pole.Clear()
                    rekordy.Add(rekord)
                    rekord = New List(Of String)
                Else
                    pole.Append(znak)
                End If
                i += 1
            Loop
            If pole.Length > 0 OrElse rekord.Count > 0 Then
                rekord.Add(pole.ToString())
                rekordy.Add(rekord)
            End If
            Return rekordy
        End Function
    End Class

End Namespace
