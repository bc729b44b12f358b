''' <summary>
''' General functions.
''' </summary>
Public Module JK_Funkcje

    Private Const Kraje_UE As String = "AUSTRIA AT|BELGIA BE|BUŁGARIA BG|CHORWACJA HR|CYPR CY|CZECHY CZ|DANIA DK|ESTONIA EE|FINLANDIA FI|FRANCJA FR|GRECJA GR|HISZPANIA ES|HOLANDIA NL|IRLANDIA IE|LITWA LT|LUKSEMBURG LU|ŁOTWA LV|MALTA MT|NIEMCY DE|POLSKA PL|PORTUGALIA PT|RUMUNIA RO|SŁOWACJA SK|SŁOWENIA SI|SZWECJA SE|WĘGRY HU|WŁOCHY IT"

    ''' <summary>An empty marker for points worth a look while tracing the program.</summary>
    Public Sub oo()
    End Sub

    ''' <summary>Encodes text for the registry: its UTF-8 bytes XOR the key, in Base64. Encoding only.</summary>
    Public Function JK_Kr(Tekst As String, Koduj As Boolean, Klucz As String) As String
        If Not Koduj Then Throw New NotSupportedException("JK_Kr tylko koduje.")
        Dim K() As Byte = Text.Encoding.UTF8.GetBytes(If(Klucz = "", "JK", Klucz))
        Dim B() As Byte = Text.Encoding.UTF8.GetBytes(Tekst)
        For i As Integer = 0 To B.Length - 1
            B(i) = B(i) Xor K(i Mod K.Length)
        Next
        Return Convert.ToBase64String(B)
    End Function

    ''' <summary>The ISO code of an EU country given by its Polish name or its code; "" for an empty or non-EU one.</summary>
    Public Function JK_Oddaj_Kraj_UE_ISO(Kraj As String) As String
        Kraj = (Kraj & "").Trim.ToUpper
        For Each Para As String In Kraje_UE.Split("|"c)
            If Kraj <> "" And (Para.StartsWith(Kraj & " ") Or Para.EndsWith(" " & Kraj)) Then Return Para.Substring(Para.Length - 2)
        Next
        Return ""
    End Function

End Module

Public Module JK_Reduktor_Pamieci

    Public Sub JK_Redukuj_Pamiec()
        GC.Collect()
        GC.WaitForPendingFinalizers()
    End Sub

End Module

Public Module JK_Funkcje_Graficzne

    Public Enum _Tlo
        Czerwony
        Czerwone = Czerwony
    End Enum

    Public Enum _Ikona
        Blad
    End Enum

    ''' <summary>Hooks MouseEnter and MouseLeave of every control, so the cursor is a hand over it.</summary>
    Public Sub JK_Dodaj_Handler_MouseEnter_Leave(Kontrolka As Control)
        For Each K As Control In Kontrolka.Controls
            AddHandler K.MouseEnter, Sub(s, e) CType(s, Control).Cursor = Cursors.Hand
            AddHandler K.MouseLeave, Sub(s, e) CType(s, Control).Cursor = Cursors.Default
            JK_Dodaj_Handler_MouseEnter_Leave(K)
        Next
    End Sub

End Module

''' <summary>
''' The licence state. No licence key exists, so the program runs as the demo version.
''' </summary>
Public Module Module_JK_Licencja

    Public _Czy_Wersja_Demo As Boolean = True
    Public _Licencja_WersjaNr As Integer = 0

End Module

Namespace JK_Mapowania_FPL

    ''' <summary>
    ''' Payment forms from Mapowania_FPL.txt beside the program, one "foreign_code=Optima_form" pair a line.
    ''' </summary>
    Public Class Mapowania_FPL_Class

        Private ReadOnly Mapa As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

        Sub New()
            For Each Linia As String In IO.File.ReadAllLines(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Mapowania_FPL.txt"))
                Dim Para() As String = Linia.Split("="c)
                If Para.Length = 2 Then Mapa(Para(0).Trim) = Para(1).Trim
            Next
        End Sub

        ''' <summary>The Optima payment form's name for the service's code, or the code itself when no pair names it.</summary>
        Public Function Oddaj_FplOptima_By_FplObca(Kod As String) As String
            Return If(Mapa.ContainsKey(Kod & ""), Mapa(Kod & ""), Kod)
        End Function

    End Class

End Namespace
