Imports System.Text.RegularExpressions

''' <summary>
''' The structures of documents passed between programs.
''' </summary>
Public Module JK_Struktury

    Public Enum _Tak_Nie
        Nie
        Tak
    End Enum

    Public Enum StawkaVAT_Flaga_Enum
        Standardowa
        Obniżona
        Zwolniona
    End Enum

    Public Class Adres_Class
        Public Ulica, Email, Kraj, KodPocztowy, Miasto As String
    End Class

    Public Class Podmiot
        ' The NIP and its country are never Nothing, because the program trims them.
        Public Nip As String = ""
        Public Nip_Kraj As String = ""
        Public PESEL, Kod, Nazwa1, Nazwa2, Nazwa3 As String
        Public Adres As New Adres_Class
        Public KontaBankowe As New List(Of String)

        ''' <summary>The NIP with its country prefix, for example PL1234567890.</summary>
        Public ReadOnly Property Nip_Pelny As String
            Get
                Return Nip_Kraj & Nip
            End Get
        End Property

        Public Sub KontaBankowe_AddNew(Konto As String)
            KontaBankowe.Add(Konto)
        End Sub

        ''' <summary>
        ''' Splits a NIP as the service sends it ("PL1234567890", "DE 123456789", "123-456-78-90") into the
        ''' country prefix, empty when there is none, and the number without spaces and dashes.
        ''' </summary>
        Public Sub NIP_rozbij_na_NIP_i_kraj(Tekst As String)
            Dim m As Match = Regex.Match((Tekst & "").Trim.ToUpper, "^([A-Z]{2})?(.*)$")
            Nip_Kraj = m.Groups(1).Value
            Nip = Regex.Replace(m.Groups(2).Value, "[\s-]", "")
        End Sub

        ''' <summary>Splits a name at word boundaries into Nazwa1, Nazwa2 and Nazwa3, 50 characters each at most.</summary>
        Public Sub Nazwa_rozbij_na_123(Nazwa As String)
            Dim Czesci(2) As String
            Dim i As Integer = 0
            For Each Slowo As String In (Nazwa & "").Split({" "c}, StringSplitOptions.RemoveEmptyEntries)
                If i < 2 AndAlso Czesci(i) <> "" AndAlso (Czesci(i) & " " & Slowo).Length > 50 Then i += 1
                Czesci(i) = (Czesci(i) & " " & Slowo).Trim
            Next
            Nazwa1 = Left(Czesci(0), 50)
            Nazwa2 = Left(Czesci(1), 50)
            Nazwa3 = Left(Czesci(2), 50)
        End Sub
    End Class

    Public Class Dokument_VAT_Class

        Public Enum _TypRejestru
            Zakupowy = 1
            Sprzedażowy = 2
        End Enum

        Public Class Pozycja
            Public StawkaVAT As String
            Public StawkaVAT_Flaga As StawkaVAT_Flaga_Enum
            Public Netto_Wal, VAT_Wal As Decimal
            Public Kategoria_Opis As String
        End Class

        Public Class Kod_JPK
            Public Kod As String
        End Class

        Public Identyfikator_Obcy_Dokumentu, NrDokumentu, Rejestr, Waluta, FormaPlatnosci, Kategoria_Opis, KorektaDo As String
        Public TypRejestru As _TypRejestru
        Public DataWystawienia, DataOperacji, DataZapisu, Termin As Date
        Public Podmiot As New JK_Struktury.Podmiot
        Public Korekta As _Tak_Nie = _Tak_Nie.Nie
        Public JPK_Kody() As Kod_JPK
        Public Pozycje() As Pozycja

        Public Sub Pozycje_AddNew(Poz As Pozycja)
            Pozycje = If(Pozycje, New Pozycja() {}).Concat({Poz}).ToArray
        End Sub
    End Class

    ''' <summary>Dokumenty_VAT is Nothing until the first AddNew.</summary>
    Public Structure Dokumenty_VAT_Class
        Public Dokumenty_VAT() As Dokument_VAT_Class

        Public Sub AddNew(Dokument As Dokument_VAT_Class)
            Dokumenty_VAT = If(Dokumenty_VAT, New Dokument_VAT_Class() {}).Concat({Dokument}).ToArray
        End Sub
    End Structure

End Module
