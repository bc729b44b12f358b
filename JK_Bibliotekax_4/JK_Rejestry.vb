Imports Microsoft.Win32

''' <summary>
''' The program's parameters: registered with a default value and kept in the current user's registry
''' under the program's key.
''' </summary>
Public Module JK_Rejestry

    Public MyApp_Par_Dodatkowe As New Parametry_Dodatkowe

    Private ReadOnly Klucz As String = "Software\JK\" & Application.ProductName

    ''' <summary>The value stored in the registry, or the registered default when none is stored.</summary>
    Public Function Rejestr_Odczytaj(Nazwa As String, Opcja As Boolean) As Object
        Using K As RegistryKey = Registry.CurrentUser.OpenSubKey(Klucz)
            Dim Wartosc As Object = K?.GetValue(Nazwa)
            If Wartosc IsNot Nothing Then Return Wartosc
        End Using
        Return If(MyApp_Par_Dodatkowe.Lista.FirstOrDefault(Function(p) p.Nazwa = Nazwa)?.Domyslna, "")
    End Function

    Public Sub Rejestr_Zapisz(Nazwa As String, Wartosc As Object, Opcja As Boolean)
        Using K As RegistryKey = Registry.CurrentUser.CreateSubKey(Klucz)
            K.SetValue(Nazwa, Wartosc & "")
        End Using
    End Sub

    Public Class Parametr
        Public Nazwa, Domyslna, Grupa, Opis As String
        Public Wartosci() As String
    End Class

    Public Class Parametry_Dodatkowe
        Public ReadOnly Lista As New List(Of Parametr)

        ''' <summary>Registers a parameter. Wartosci, when given, is the list to choose from in the parameters window.</summary>
        Public Sub AddNew(Nazwa As String, Domyslna As String, Grupa As String, Wartosci() As String, Opis As String)
            Lista.RemoveAll(Function(p) p.Nazwa = Nazwa)
            Lista.Add(New Parametr With {.Nazwa = Nazwa, .Domyslna = Domyslna, .Grupa = Grupa, .Wartosci = Wartosci, .Opis = Opis})
        End Sub
    End Class

End Module
