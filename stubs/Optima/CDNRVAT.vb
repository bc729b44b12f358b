' Zastępca programu Optima: zapisy rejestru VAT (CDNRVAT), tylko składowe, których używa program.
Imports System.Xml.Serialization

Namespace CDNRVAT

    Public Class VAT
        Inherits CDNBase.Obiekt
        Public PodmiotTyp, PodID, Typ, JPK_FA, Korekta As Integer
        Public Dokument, Rejestr, KorektaDo, NipE, Pesel As String
        Public Nazwa1, Nazwa2, Nazwa3, Ulica, KodPocztowy, Miasto As String
        Public DataZap, DataWys, DataOpe, Termin As Date
        Public FormaPlatnosci As CDNHeal.FormaPlatnosci
        Public Waluta, WalutaDoVAT As CDNHeal.Waluta
        Public KodyJPK As New List(Of String)
        Public Elementy As New Elementy

        ''' <summary>Nazwy, NIP i adres kontrahenta przechodzą na zapis.</summary>
        <XmlIgnore> Public WriteOnly Property Podmiot As CDNHeal.Kontrahent
            Set(K As CDNHeal.Kontrahent)
                Nazwa1 = K.Nazwa1 : Nazwa2 = K.Nazwa2 : Nazwa3 = K.Nazwa3 : NipE = K.NipE
                Ulica = K.Adres.Ulica : KodPocztowy = K.Adres.KodPocztowyZKreska : Miasto = K.Adres.Miasto
            End Set
        End Property

        ''' <summary>Zastępca nie zna kursów walut: kwoty zostają w walucie dokumentu.</summary>
        Public Sub PrzeliczPoZmianieWaluty(Pole As String)
        End Sub

        Public Sub DodajKodJPKV7Bezwarunkowo(Kod As String)
            KodyJPK.Add(Kod)
        End Sub

        ''' <summary>Numery zapisanych zapisów o tym samym numerze, typie rejestru i kontrahencie; "" gdy ich nie ma.</summary>
        Public Function SprawdzDuplikatVATEx(Opcje As Integer) As String
            Return String.Join(", ", Sesja.Login.Wczytaj().RejestryVat.Where(Function(v) v.ID <> ID And v.Dokument = Dokument And v.Typ = Typ And v.PodID = PodID).Select(Function(v) v.Rejestr & " " & v.Dokument))
        End Function

        Protected Overrides Function Pole(Kolumna As String) As Object
            Throw New ArgumentException("Nieznana kolumna: " & Kolumna)
        End Function
    End Class

    Public Class Elementy
        Inherits List(Of VATElement)

        Public Function AddNew() As VATElement
            AddNew = New VATElement
            Add(AddNew)
        End Function
    End Class

    Public Class VATElement
        Public KatOpis As String
        Public Stawka, Netto, VAT As Decimal
        Public Flaga, Odliczenia As Integer
    End Class

End Namespace
