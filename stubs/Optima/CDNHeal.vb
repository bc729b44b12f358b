' A stand-in for the Optima ERP: counterparties, payment forms and currencies (CDNHeal), only the members that the program calls.
Imports System.Text.RegularExpressions
Imports System.Xml.Serialization

Namespace CDNHeal

    Public Class Kontrahent
        Inherits CDNBase.Obiekt
        Public PodmiotTyp As Integer = 1
        Public Akronim As String = ""
        Public NumerNIP As New NumerNIP
        Public KrajISO As String = ""
        Public Finalny, Export As Integer
        Public Pesel, Nazwa1, Nazwa2, Nazwa3 As String
        Public Adres As New Adres
        Public FormaPlatnosci As FormaPlatnosci

        ''' <summary>The NIP without its country prefix, as NumerNIP holds it.</summary>
        Public ReadOnly Property Nip As String
            Get
                Return NumerNIP.NipE
            End Get
        End Property

        ''' <summary>The NIP with its country prefix. Set directly, it goes whole into NumerNIP, with no country.</summary>
        <XmlIgnore> Public Property NipE As String
            Get
                Return NumerNIP.NIPKraj & NumerNIP.NipE
            End Get
            Set(Wartosc As String)
                NumerNIP.NIPKraj = ""
                NumerNIP.NipE = Wartosc
            End Set
        End Property

        Protected Overrides Function Pole(Kolumna As String) As Object
            Select Case Kolumna
                Case "Knt_KntID" : Return ID
                Case "Knt_Kod" : Return Akronim
                Case "Knt_Nip" : Return Nip
                Case "Knt_NipKraj" : Return NumerNIP.NIPKraj
            End Select
            Throw New ArgumentException("Nieznana kolumna: " & Kolumna)
        End Function
    End Class

    Public Class NumerNIP
        Public NIPKraj As String = ""
        Public NipE As String = ""

        ''' <summary>0 for a Polish NIP (no country or PL) that is not ten digits or has a wrong check digit, else 1.</summary>
        Public Function SprawdzNIP(Kraj As String, Nip As String) As Integer
            If (Kraj & "").Trim <> "" AndAlso Kraj.Trim.ToUpper <> "PL" Then Return 1
            If Not Regex.IsMatch(Nip & "", "^\d{10}$") Then Return 0
            Dim Wagi() As Integer = {6, 5, 7, 2, 3, 4, 5, 6, 7}
            Dim Suma As Integer = Enumerable.Range(0, 9).Sum(Function(i) Wagi(i) * Val(Nip(i)))
            Return If(Suma Mod 11 = Val(Nip(9)), 1, 0)
        End Function
    End Class

    Public Class Adres
        Public Ulica, KodPocztowyZKreska, Miasto, Kraj As String
    End Class

    Public Class FormaPlatnosci
        Inherits CDNBase.Obiekt
        Public Nazwa As String = ""

        Protected Overrides Function Pole(Kolumna As String) As Object
            If Kolumna = "FPl_Nazwa" Then Return Nazwa
            Throw New ArgumentException("Nieznana kolumna: " & Kolumna)
        End Function
    End Class

    Public Class Waluta
        Inherits CDNBase.Obiekt
        Public Symbol As String = ""

        Protected Overrides Function Pole(Kolumna As String) As Object
            If Kolumna = "WNa_Symbol" Then Return Symbol
            Throw New ArgumentException("Nieznana kolumna: " & Kolumna)
        End Function
    End Class

End Namespace
