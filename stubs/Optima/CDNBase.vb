' A stand-in for the Optima ERP, which these machines lack: the COM types CDNBase, CDNHeal and CDNRVAT,
' only the members that the program calls. Each company's data is one XML file (<database>.xml) in the
' folder that the environment variable OPTIMA_DANE names.
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Xml.Serialization

Namespace CDNBase

    ''' <summary>One company's data, as its file holds it.</summary>
    Public Class Firma
        Public Nazwa As String = ""
        Public Kontrahenci As New List(Of CDNHeal.Kontrahent)
        Public FormyPlatnosci As New List(Of CDNHeal.FormaPlatnosci)
        Public Waluty As New List(Of CDNHeal.Waluta)
        Public RejestryVat As New List(Of CDNRVAT.VAT)
    End Class

    Public Class Application

        Private Shared ReadOnly Property Folder As String
            Get
                Return Environment.GetEnvironmentVariable("OPTIMA_DANE")
            End Get
        End Property

        ''' <summary>The companies of the data folder as "name;database", the database being the file name without extension.</summary>
        Public Function Firmy() As List(Of String)
            Return Directory.GetFiles(Folder, "*.xml").OrderBy(Function(p) p).Select(Function(p) New Login(p).Wczytaj().Nazwa & ";" & Path.GetFileNameWithoutExtension(p)).ToList()
        End Function

        Public Function Login(Baza As String) As Login
            Dim Plik As String = Path.Combine(Folder, Baza & ".xml")
            If Not File.Exists(Plik) Then Throw New FileNotFoundException("Brak bazy firmy: " & Baza, Plik)
            Return New Login(Plik)
        End Function
    End Class

    Public Class Login
        Private Shared ReadOnly Serializer As New XmlSerializer(GetType(Firma))
        Private ReadOnly Plik As String

        Friend Sub New(Plik As String)
            Me.Plik = Plik
        End Sub

        Public Function CreateSession() As AdoSession
            Return New AdoSession(Me)
        End Function

        Friend Function Wczytaj() As Firma
            Using s As Stream = File.OpenRead(Plik)
                Return Serializer.Deserialize(s)
            End Using
        End Function

        Friend Sub Zapisz(F As Firma)
            Using s As Stream = File.Create(Plik)
                Serializer.Serialize(s, F)
            End Using
        End Sub
    End Class

    ''' <summary>
    ''' Objects taken from a session or added in it reach the company's file only through its Save.
    ''' Item always reads the current file, so it sees what other sessions saved.
    ''' </summary>
    Public Class AdoSession
        Friend ReadOnly Login As Login
        Private ReadOnly Obiekty As New List(Of (Obiekt As Obiekt, Lista As Func(Of Firma, IList)))

        Friend Sub New(Login As Login)
            Me.Login = Login
        End Sub

        Public Function CreateObject(Nazwa As String) As Object
            Select Case Nazwa
                Case "CDN.Kontrahenci" : Return New Kolekcja(Of CDNHeal.Kontrahent)(Me, Function(f) f.Kontrahenci)
                Case "CDN.RejestryVat" : Return New Kolekcja(Of CDNRVAT.VAT)(Me, Function(f) f.RejestryVat)
                Case "CDN.FormyPlatnosci" : Return New Kolekcja(Of CDNHeal.FormaPlatnosci)(Me, Function(f) f.FormyPlatnosci)
                Case "CDN.Waluty" : Return New Kolekcja(Of CDNHeal.Waluta)(Me, Function(f) f.Waluty)
            End Select
            Throw New ArgumentException("Nieznany obiekt: " & Nazwa)
        End Function

        Friend Sub Sledz(O As Obiekt, Lista As Func(Of Firma, IList))
            O.Sesja = Me
            Obiekty.Add((O, Lista))
        End Sub

        ''' <summary>New objects get the next ID; taken ones replace the record with the same ID in the file.</summary>
        Public Sub Save()
            Dim F As Firma = Login.Wczytaj()
            For Each z In Obiekty
                Dim Lista As IList = z.Lista(F)
                If z.Obiekt.ID = 0 Then z.Obiekt.ID = Lista.Cast(Of Obiekt).Select(Function(x) x.ID).DefaultIfEmpty().Max() + 1
                Dim i As Integer = Lista.Cast(Of Obiekt).ToList().FindIndex(Function(x) x.ID = z.Obiekt.ID)
                If i < 0 Then Lista.Add(z.Obiekt) Else Lista(i) = z.Obiekt
            Next
            Login.Zapisz(F)
        End Sub
    End Class

    Public Class Kolekcja(Of T As {Obiekt, New})
        Private ReadOnly Sesja As AdoSession
        Private ReadOnly Lista As Func(Of Firma, IList)

        Friend Sub New(Sesja As AdoSession, Lista As Func(Of Firma, IList))
            Me.Sesja = Sesja
            Me.Lista = Lista
        End Sub

        ''' <summary>The first object that matches the filter; an exception when there is none.</summary>
        Public Function Item(Filtr As String) As T
            Dim O As T = Lista(Sesja.Login.Wczytaj()).Cast(Of T).FirstOrDefault(Function(x) x.Pasuje(Filtr))
            If O Is Nothing Then Throw New KeyNotFoundException("Nie znaleziono obiektu: " & Filtr)
            Sesja.Sledz(O, Lista)
            Return O
        End Function

        Public Function AddNew() As T
            Dim O As New T
            Sesja.Sledz(O, Lista)
            Return O
        End Function
    End Class

    Public MustInherit Class Obiekt
        Public Property ID As Integer
        Friend Sesja As AdoSession

        ''' <summary>The value of a column that Item filters by.</summary>
        Protected MustOverride Function Pole(Kolumna As String) As Object

        ''' <summary>Conditions "column = 'text'" or "column = number" joined by and; '' is a quote.</summary>
        Friend Function Pasuje(Filtr As String) As Boolean
            For Each m As Match In Regex.Matches(Filtr, "(\w+)\s*=\s*(?:'((?:[^']|'')*)'|(-?\d+))")
                Dim Wartosc As String = If(m.Groups(2).Success, m.Groups(2).Value.Replace("''", "'"), m.Groups(3).Value)
                If Not String.Equals(CStr(Pole(m.Groups(1).Value)), Wartosc, StringComparison.OrdinalIgnoreCase) Then Return False
            Next
            Return True
        End Function
    End Class

End Namespace
