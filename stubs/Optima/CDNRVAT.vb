' A stand-in for the Optima ERP: VAT register records (CDNRVAT), only the members that the program calls.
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

        ''' <summary>The counterparty's names, NIP, address and payment form go onto the record.</summary>
        <XmlIgnore> Public WriteOnly Property Podmiot As CDNHeal.Kontrahent
            Set(K As CDNHeal.Kontrahent)
                Nazwa1 = K.Nazwa1 : Nazwa2 = K.Nazwa2 : Nazwa3 = K.Nazwa3 : NipE = K.NipE
                Ulica = K.Adres.Ulica : KodPocztowy = K.Adres.KodPocztowyZKreska : Miasto = K.Adres.Miasto
                FormaPlatnosci = K.FormaPlatnosci
            End Set
        End Property

        ''' <summary>The stand-in keeps no exchange rates, so the amounts stay in the document's currency.</summary>
        Public Sub PrzeliczPoZmianieWaluty(Pole As String)
        End Sub

        Public Sub DodajKodJPKV7Bezwarunkowo(Kod As String)
            KodyJPK.Add(Kod)
        End Sub

        ''' <summary>The saved records with the same number, register type and counterparty; "" when there are none.</summary>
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
