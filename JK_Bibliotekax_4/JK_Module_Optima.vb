''' <summary>
''' The connection to Optima: its companies, logging into the chosen one and logging out.
''' </summary>
Public Module JK_Module_Optima

    Public _Wspolpraca_Z_Optima As Boolean
    Public _Sprawdzac_Wersje As Boolean = True
    Public _Serwer As String = "(local)"
    Public _Serwer_Integrated_Security As Boolean = True
    Public _Serwer_User As String = ""
    Public _Serwer_Haslo As String = ""
    Public JK_OPT_Login As CDNBase.Login
    Public JK_OPT_Sesja As CDNBase.AdoSession
    Private JK_OPT_Firmy As New List(Of String)

    ''' <summary>
    ''' Sets up the connection to Optima. The form's Tag becomes True when Optima lists at least one
    ''' company; otherwise it stays False and the status window says why.
    ''' </summary>
    Public Sub Ustal_Connection(Formatka As Form, Moduly As String, Opcja As Boolean)
        Formatka.Tag = False
        Try
            JK_OPT_Firmy = New CDNBase.Application().Firmy()
            If JK_OPT_Firmy.Count > 0 Then
                Formatka.Tag = True
            Else
                Form_Status_Dodaj_Opis("#COptima nie ma żadnej firmy.", False, "", False, False)
            End If
        Catch ex As Exception
            _Bledy_Obsluga_Komunikatow_Catch("#CBrak połączenia z Optimą (moduły " & Moduly & "):", ex, _Tlo.Czerwony, _Ikona.Blad)
        End Try
    End Sub

    ''' <summary>Fills the form's ComboBox_Bazy_Wielofirmowosc with Optima's companies ("name;database") and selects the first.</summary>
    Public Sub JK_OPT_Wielofirmowosc(Formatka As Form)
        Dim Combo As ComboBox = Formatka.Controls.Find("ComboBox_Bazy_Wielofirmowosc", True)(0)
        Combo.Items.AddRange(JK_OPT_Firmy.ToArray)
        If Combo.Items.Count > 0 Then Combo.SelectedIndex = 0
    End Sub

    ''' <summary>Logs into the company chosen in the combo ("name;database") through the given Optima application and hands the log-in back in Login.</summary>
    Public Function JK_CDN_Logowanie_OPT(Moduly As String, Combo As ComboBox, Aplikacja As CDNBase.Application, ByRef Login As CDNBase.Login, Opcja_1 As Boolean, Opcja_2 As Object, Opcja_3 As Boolean) As Boolean
        Try
            Login = Aplikacja.Login(Combo.Text.Split(";"c)(1))
            Form_Status_Dodaj_Opis("Zalogowano do firmy " & Combo.Text & " (moduły " & Moduly & ").", False, "", False, False)
            Return True
        Catch ex As Exception
            _Bledy_Obsluga_Komunikatow_Catch("#CBłąd logowania do Optimy:", ex, _Tlo.Czerwony, _Ikona.Blad)
            Return False
        End Try
    End Function

    Public Sub Wylogowanie(Opcja_1 As Object, Opcja_2 As Boolean)
        JK_OPT_Sesja = Nothing
        JK_OPT_Login = Nothing
        Form_Status_Dodaj_Opis("Wylogowano z Optimy.", False, "", False, False)
    End Sub

End Module

''' <summary>
''' SQL commands on the company's database.
''' </summary>
Public Module Module_JK_Tabele

    Public Connection_Baza As SqlClient.SqlConnection
    Public Tabela_WykonajPolecenie_Baza_Command As SqlClient.SqlCommand

    ''' <summary>Adds to the STAT table of the company's database which program used it, and when.</summary>
    Public Sub Tabeal_STAT()
        With Tabela_WykonajPolecenie_Baza_Command
            .CommandText = "IF OBJECT_ID('dbo.STAT') IS NULL CREATE TABLE dbo.STAT (Program NVARCHAR(128), Data DATETIME); INSERT INTO dbo.STAT VALUES (@Program, GETDATE())"
            .Parameters.Clear()
            .Parameters.AddWithValue("@Program", Application.ProductName)
            .ExecuteNonQuery()
        End With
    End Sub

End Module
