' Imports documents and writes each one as a VAT register record through CDN session objects,
' finding or creating the counterparty first and reporting every outcome back through
' Potwierdz_Dokument. The constructor registers the extra settings and connects, and Form1_Load
' reads one setting and sets the date range. Clicking Button_Zapisz runs Importuj_Dane, logs in,
' then hands _Dokumenty.Dokumenty_VAT to Dodaj_Vat_New. That loop opens a new JK_OPT_Sesja per
' document, looks the counterparty up by NIP and, when that fails, calls Dodaj_KNT_New.
' Dodaj_KNT_New either saves a new counterparty or falls back to the record coded !NIEOKREŚLONY!,
' using the shared sesja_KNT and Podmioty fields.
Imports JK_Bibliotekax_4
Imports JK_Bibliotekax_4.JK_Struktury
Imports JK_Bibliotekax_4.JK_Tabele
Imports JK_Bibliotekax_4.Module_JK_Tabele
Imports JK_Bibliotekax_4.JK_Funkcje
Imports JK_Bibliotekax_4.Module_JK_Funkcje
Imports JK_Bibliotekax_4.JK_Reduktor_Pamieci
Imports JK_Bibliotekax_4.Module_JK_Licencja
Imports JK_Bibliotekax_4.JK_Optima
Imports JK_Bibliotekax_4.JK_Module_Optima
Imports JK_Bibliotekax_4.JK_Rejestry
Imports JK_Bibliotekax_4.Module_Form_Status
Imports JK_Bibliotekax_4.JK_NIP
Imports JK_Bibliotekax_4.JK_Module1
Imports JK_Bibliotekax_4.JK_Funkcje_Graficzne


Public Class Form1
#Region "Deklaracje"
    Dim WartosciParagonów
    Public pom_TYP_PLIKU As String = ""

    ''' <summary>
    ''' Overwritten in Form1_Load from the stored setting. When True, Dodaj_Vat_New does not assign
    ''' FormaPlatnosci, so the VAT record keeps whatever payment form it gets without this code.
    ''' </summary>
    Dim Czy_przepisywac_forme_platnoci_z_Kontrahenta As Boolean = True

    ''' <summary>
    ''' Session for counterparty work only, separate from JK_OPT_Sesja that saves the VAT record.
    ''' Each call of Dodaj_KNT_New or Uzyj_KNT_Nieokreslony_New replaces it.
    ''' </summary>
    Dim sesja_KNT As CDNBase.AdoSession

    ''' <summary>
    ''' Late-bound "CDN.Kontrahenci" collection from sesja_KNT, kept between calls of Dodaj_KNT_New.
    ''' </summary>
    Dim Podmioty
    ''' <summary>
    ''' Nothing here changes it, so Dodaj_KNT_New validates the NIP before every creation.
    ''' </summary>
    Dim sprawdzanie_NIP As Boolean = True


#End Region

#Region "Form_Load"
    ''' <summary>
    ''' Registers the extra settings (name, default, group, allowed values), then connects.
    ''' Ustal_Connection requires modules "KB;KP" and sets Me.Tag. A False tag ends the process with
    ''' End, before Load runs.
    ''' </summary>
    Sub New()

        InitializeComponent()


        MyApp_Par_Dodatkowe.AddNew("ClientID", "<CLIENT_ID>", "wFLOW", Nothing, Nothing)
        MyApp_Par_Dodatkowe.AddNew("ClientID_Secret", "<CLIENT_SECRET>", "wFLOW", Nothing, Nothing)
        MyApp_Par_Dodatkowe.AddNew("Organizacja", "<ORGANIZACJA>", "wFLOW", Nothing, Nothing)
        MyApp_Par_Dodatkowe.AddNew("Adres_Token", "https://account.wflow.com/connect/token", "wFLOW", Nothing, Nothing)
        MyApp_Par_Dodatkowe.AddNew("Adres_API", "https://api.wflow.com/api/", "wFLOW", Nothing, Nothing)


        MyApp_Par_Dodatkowe.AddNew("Wymagane moduły Optimy <KB;KB+;HA;HA+;KP;KH;KH+>", "KB;KP", "", Nothing, Nothing)
        ' The allowed values {"Tak","Nie"} match the "TAK" comparison in Form1_Load.
        MyApp_Par_Dodatkowe.AddNew("Czy przepisywać formę płatnoći z Kontrahenta", "Nie", "", New String() {"Tak", "Nie"}, Nothing)
        ' Read once per run in Dodaj_Vat_New. "BRAK" in any case, or an empty value, skips the
        ' default JPK code.
        MyApp_Par_Dodatkowe.AddNew("Ustaw domyślny kod JPK (np. MR_UZ) lub wpisz BRAK aby pominąć", "BRAK", "", Nothing, Nothing)

        JK_Dodaj_Handler_MouseEnter_Leave(Me)

        _Wspolpraca_Z_Optima = True
        _Sprawdzac_Wersje = False
        Ustal_Connection(Me, "KB;KP", True)
        ' End stops the whole application immediately. No form is shown and no cleanup code runs.
        If Me.Tag = False Then
            End
        End If

    End Sub
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        SS_Dolny.Visible = True
        SS_Gorny.Visible = True
        ' The maximize label shows only if the form already has focus at this moment.
        TSSL_Maximize.Visible = Me.Focused

        TSL_Status.TextAlign = ContentAlignment.MiddleLeft


        _Czy_Wersja_Demo = _Czy_Wersja_Demo
        Rejestr_Zapisz("Parametry2", JK_Kr(JK_Kr(Now.ToString & 12345, True, ""), True, ""), False)

        JK_OPT_Wielofirmowosc(Me)

        My.Application.DoEvents()
        ' Only a trimmed, case-insensitive "TAK" turns copying on. For example " tak " gives True,
        ' while "Nie", empty or any other text gives False.
        Czy_przepisywac_forme_platnoci_z_Kontrahenta = Rejestr_Odczytaj("Czy przepisywać formę płatnoći z Kontrahenta", False).ToString.ToUpper.Trim = "TAK"

        ' Sets the range from the 1st of the current month to its last day. DTP_Do is the 1st plus
        ' one month minus one day, so the range spans 28 to 31 days as the month requires.
        DTP_Od.Value = Format(Now, "yyyy-MM-01")
        DTP_Do.Value = DTP_Od.Value.AddMonths(+1).AddDays(-1)

        ' Cleared only after the dates are set. The ValueChanged handlers return while _load is
        ' set, so loading the dates does not enable Button_Zapisz.
        _load = False
        TSL_Status.Visible = True
        TSL_Status.Text = ""


        '' opcje Wflow zmiana protokołu komunikacji
        System.Net.ServicePointManager.Expect100Continue = True
        ' ServicePointManager settings are process-wide and affect connections opened after this
        ' point.
        System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12

    End Sub
#End Region

#Region "Metody"
    Private Sub Button_Zapisz_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Zapisz.Click
        ' Disabled to block a second run. Only the date, checkbox or database selection handlers
        ' enable it again.
        Button_Zapisz.Enabled = False

        Form_Status_Kasuj_Poprzedne_Statusy()
        If Not IsNothing(Form_Status_Formatka) Then
            If Form_Status_Formatka.Visible Then Form_Status_Formatka.Select()

        End If


        ' Fills _Dokumenty. The check below treats a Nothing array as nothing to write and skips
        ' the login.
        Importuj_Dane()

        If Not IsNothing(_Dokumenty.Dokumenty_VAT) Then
            ' Dodaj_Vat_New runs only when this login into the database chosen in the combo box
            ' succeeds. It uses JK_OPT_Login to create its sessions.
            If JK_CDN_Logowanie_OPT("KB;KP", ComboBox_Bazy_Wielofirmowosc,
           New CDNBase.Application, JK_OPT_Login, False, Nothing, False) Then
                Dodaj_Vat_New()
            End If
        End If
    End Sub

    Private Sub ComboBox_Bazy_Wielofirmowosc_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBox_Bazy_Wielofirmowosc.SelectedIndexChanged
        ' Selecting a database has any effect only when _Licencja_WersjaNr is above 1.
        If _Licencja_WersjaNr > 1 Then
            Button_Zapisz.Enabled = True

            ' Item text must contain at least one ';'. Element 1 is the database name, so
            ' "Firma;BazaX" gives "BazaX".
            Dim Wsk() As String = ComboBox_Bazy_Wielofirmowosc.Text.Split(";")
            Dim Baza As String = Wsk(1)
            ' Uses either Windows integrated security or the stored user and password, depending
            ' on _Serwer_Integrated_Security.
            Dim Connection_String As String = "Data Source=" + _Serwer + ";" +
                        "Initial Catalog=" + Baza + ";" +
                        IIf(_Serwer_Integrated_Security = True, "Integrated Security=True", "user id=" + _Serwer_User + ";password=" + _Serwer_Haslo).ToString()

            Try
                ' Closes any previous connection. Any exception, such as no connection existing
                ' yet, is ignored.
                Connection_Baza.Close()
            Catch ex As Exception
            End Try
            Connection_Baza = New System.Data.SqlClient.SqlConnection(Connection_String)
            Connection_Baza.Open()
            ' A fresh command is bound to the new connection, so later Tabela_WykonajPolecenie
            ' calls run against the chosen database with a 15-second timeout.
            Tabela_WykonajPolecenie_Baza_Command = New System.Data.SqlClient.SqlCommand

            Tabela_WykonajPolecenie_Baza_Command.Connection = Connection_Baza
            Tabela_WykonajPolecenie_Baza_Command.CommandTimeout = 15
            Tabela_WykonajPolecenie_Baza_Command.CommandType = CommandType.Text

            Tabeal_STAT()

        End If
    End Sub

#Region "VAT"
    ''' <summary>
    ''' Processes the documents in order. Each document has its own inner Try, so one failure is
    ''' logged and confirmed as failed while the loop goes on. The demo limit is checked after each
    ''' document, whether it succeeded or failed. With 15 documents in demo mode, the loop stops
    ''' after the 10th.
    ''' </summary>
    Sub Dodaj_Vat_New()

        Dim ii As Integer = 0

        If Not IsNothing(_Dokumenty.Dokumenty_VAT) AndAlso _Dokumenty.Dokumenty_VAT.Length > 0 Then

            Form_Status_Dodaj_Opis("Liczba dokumentów do przeniesienia: " & _Dokumenty.Dokumenty_VAT.Length, False, "", False, False)
            If _Czy_Wersja_Demo Then
                Form_Status_Dodaj_Opis("#CWersja DEMO przenosi max 10 dokumentów.", False, "", False, False)
            End If

            Dim Mapa_FPl As New JK_Mapowania_FPL.Mapowania_FPL_Class
            ' Read once before the loop and uppercased, so each document gets the same default
            ' code.
            Dim OpisDomyslnegoJpkKod As String = Rejestr_Odczytaj("Ustaw domyślny kod JPK (np. MR_UZ) lub wpisz BRAK aby pominąć", False).ToString.Trim.ToUpper

            For Each Don In _Dokumenty.Dokumenty_VAT
                Try
                    ii = ii + 1
                    Form_Status_Dodaj_Opis("#SGeneruję zapisy vat (" & ii & " z " & _Dokumenty.Dokumenty_VAT.Length & ") dokument: " & Don.NrDokumentu & " dla kontrahenta: " & Don.Podmiot.Nazwa1, False, "", False, False)
                    TSL_Status.Text = "(" & ii & " z " & _Dokumenty.Dokumenty_VAT.Length & ") " & Don.NrDokumentu & vbCrLf & Don.Podmiot.Nazwa1
                    My.Application.DoEvents()

                    Try

                        ' A fresh session per document means the Save below writes only this
                        ' document's record and the counterparty objects read into it.
                        JK_OPT_Sesja = JK_OPT_Login.CreateSession

                        Dim Vat As CDNRVAT.VAT
                        Dim VatPoz As CDNRVAT.VATElement

                        Dim Kontrahent_KNT As CDNHeal.Kontrahent

                        Try
                            If Don.Podmiot.Nip_Pelny.Trim <> "" Then
                                ' The country prefix is added to the filter only when Nip_Kraj is
                                ' non-empty and not "PL". For Nip_Kraj "DE" and Nip "123", the
                                ' filter is "Knt_NipKraj = 'DE' and  Knt_Nip='123' ". Single
                                ' quotes are doubled to keep the filter valid. A lookup that
                                ' throws falls into the Catch and creates the counterparty.
                                Kontrahent_KNT = JK_OPT_Sesja.CreateObject("CDN.Kontrahenci").Item(IIf(Don.Podmiot.Nip_Kraj.Trim.ToUpper <> "PL" And Don.Podmiot.Nip_Kraj.Trim <> "", "Knt_NipKraj = '" & Replace(Don.Podmiot.Nip_Kraj, "'", "''") & "' and ", "") & " Knt_Nip='" & Replace(Don.Podmiot.Nip, "'", "''") & "' ")
                            Else
                                Form_Status_Dodaj_Opis_Debug("#P (Odszukanie kontrahenta - pusty NIP)", False, "", False)
                                Kontrahent_KNT = Dodaj_KNT_New(Don.Podmiot)
                            End If
                        Catch ex As Exception
                            Form_Status_Dodaj_Opis_Debug("#CBłąd! (Odszukanie kontrahenta) => " & ex.Message, False, "", False)
                            Kontrahent_KNT = Dodaj_KNT_New(Don.Podmiot)
                        End Try

                        Vat = JK_OPT_Sesja.CreateObject("CDN.RejestryVat").AddNew

                        'setting kontrahenta
                        Vat.PodmiotTyp = Kontrahent_KNT.PodmiotTyp
                        ' The counterparty's ID, type, object and NIP are copied so the record is
                        ' linked to the found or created counterparty.
                        Vat.PodID = Kontrahent_KNT.ID
                        Vat.Podmiot = Kontrahent_KNT
                        Vat.NipE = Kontrahent_KNT.NipE
                        Vat.Pesel = Don.Podmiot.PESEL

                        'setting lupa
                        Vat.JPK_FA = 1

                        'setting pliku
                        Vat.Dokument = Don.NrDokumentu
                        Vat.Typ = Don.TypRejestru
                        Vat.Rejestr = Don.Rejestr
                        Try
                            ' A valid date other than 0001-01-01 is used as the entry date.
                            ' Otherwise the operation date is used.
                            If IsDate(Don.DataZapisu) AndAlso Format(Don.DataZapisu, "yyyy-MM-dd") <> "0001-01-01" Then
                                Vat.DataZap = Format(Don.DataZapisu, "yyyy-MM-dd")
                            Else
                                Vat.DataZap = Don.DataOperacji
                            End If

                            Vat.DataWys = Don.DataWystawienia
                            Vat.DataOpe = Don.DataOperacji
                        Catch ex As Exception
                            ' A date failure is only reported. The record continues with whichever
                            ' dates were set before the error.
                            _Bledy_Obsluga_Komunikatow_Catch("#CBłąd! => ", ex, _Tlo.Czerwone, _Ikona.Blad)
                        End Try

                        If Not Czy_przepisywac_forme_platnoci_z_Kontrahenta Then
                            'setting płatność
                            Vat.FormaPlatnosci = JK_OPT_Sesja.CreateObject("CDN.FormyPlatnosci").Item("FPl_Nazwa='" & Replace(Mapa_FPl.Oddaj_FplOptima_By_FplObca(Don.FormaPlatnosci), "'", "''") & "'")
                        End If
                        ' Currency is set only for a non-empty code other than PLN.
                        ' PrzeliczPoZmianieWaluty("Waluta") runs after both currency fields are
                        ' assigned.
                        If Not IsNothing(Don.Waluta) AndAlso (Don.Waluta.Trim <> "" And Don.Waluta.Trim.ToUpper <> "PLN") Then
                            Dim Wal As CDNHeal.Waluta = JK_OPT_Sesja.CreateObject("CDN.Waluty").Item("WNa_Symbol='" & Replace(Don.Waluta.Trim.ToUpper, "'", "''") & "'")
                            Vat.Waluta = Wal
                            Vat.WalutaDoVAT = Wal
                            Vat.PrzeliczPoZmianieWaluty("Waluta")
                        End If


                        ' Same rule as the entry date: only a real date other than 0001-01-01 sets
                        ' the due date.
                        If IsDate(Don.Termin) AndAlso Format(Don.Termin, "yyyy-MM-dd") <> "0001-01-01" Then
                            Vat.Termin = Format(Don.Termin, "yyyy-MM-dd")
                        End If

                        If Don.Korekta = _Tak_Nie.Tak Then
                            Vat.Korekta = 1
                            Vat.KorektaDo = Don.KorektaDo
                        End If


                        ' The default code is added before the document's own JPK codes. Both use
                        ' the unconditional add method.
                        If OpisDomyslnegoJpkKod <> "BRAK" And OpisDomyslnegoJpkKod <> "" Then
                            Vat.DodajKodJPKV7Bezwarunkowo(OpisDomyslnegoJpkKod)
                        End If

                        If Not IsNothing(Don.JPK_Kody) Then
                            For Each JK In Don.JPK_Kody
                                Vat.DodajKodJPKV7Bezwarunkowo(JK.Kod)
                            Next
                        End If

                        ' Each item becomes one register element with deduction flag 1. Net and
                        ' VAT amounts are taken in the document currency (the _Wal fields).
                        Dim IiPoz As Integer = 0
                        If Not IsNothing(Don.Pozycje) Then
                            For Each Poz In Don.Pozycje

                                IiPoz = IiPoz + 1
                                VatPoz = Vat.Elementy.AddNew


                                VatPoz.KatOpis = Poz.Kategoria_Opis

                                VatPoz.Stawka = Poz.StawkaVAT
                                VatPoz.Flaga = Poz.StawkaVAT_Flaga
                                'setting odliczenia
                                VatPoz.Odliczenia = 1

                                VatPoz.Netto = Poz.Netto_Wal
                                VatPoz.VAT = Poz.VAT_Wal

                                Form_Status_Dodaj_Opis("     Dodaję pozycję (" & IiPoz & " z " & Don.Pozycje.Length & ") Netto: " & Format(VatPoz.Netto, "# ### ##0.00") & "  VAT: " & Format(VatPoz.VAT, "# ### ##0.00"), False, "", False, False)
                                TSL_Status.Text = "(" & ii & " z " & _Dokumenty.Dokumenty_VAT.Length & ") dokument: " & Don.NrDokumentu & " dla kontrahenta: " & Don.Podmiot.Nazwa1 & vbCrLf &
                                    "(Pozycja dokumentu " & IiPoz & " z " & Don.Pozycje.Length & ") Netto: " & Format(VatPoz.Netto, "# ### ##0.00") & "  VAT: " & Format(VatPoz.VAT, "# ### ##0.00")
                            Next
                        End If

                        ' An empty string means no duplicates were found. Only then is the session
                        ' saved and the document confirmed with the new record's ID. Otherwise
                        ' nothing is saved and the document is reported as failed with the
                        ' duplicate list.
                        Dim Duplikaty As String = Vat.SprawdzDuplikatVATEx(0)
                        If Duplikaty = "" Then
                            JK_OPT_Sesja.Save()
                            JK_Redukuj_Pamiec()

                            ' Vat.ID is read after Save, so the confirmation carries the ID the
                            ' record was stored under.
                            Potwierdz_Dokument(Don.Identyfikator_Obcy_Dokumentu, True, "Wyslano do Optimy, VaN_ID=" & Vat.ID)
                            oo()
                        Else
                            Form_Status_Dodaj_Opis("#CBłąd generowania zapisu VAT! - duplikacja z dokumentem(ami): " & Duplikaty, False, "", False, False)
                            Potwierdz_Dokument(Don.Identyfikator_Obcy_Dokumentu, False, "Błąd generowania zapisu VAT! - duplikacja z dokumentem(ami): " & Duplikaty)
                        End If
                    Catch ex As Exception
                        ' When an inner exception exists, its message is appended, because that is
                        ' where the underlying cause is reported.
                        If Not IsNothing(ex.InnerException) Then
                            Form_Status_Dodaj_Opis("#CBłąd generowania zapisu VAT! " & vbCrLf & ex.Message & vbCrLf & ex.InnerException.Message & vbCrLf & Don.NrDokumentu, False, "", False, False)
                            Potwierdz_Dokument(Don.Identyfikator_Obcy_Dokumentu, False, "Błąd generowania zapisu VAT! " & vbCrLf & ex.Message & vbCrLf & ex.InnerException.Message)
                        Else
                            Form_Status_Dodaj_Opis("#CBłąd generowania zapisu VAT! " & vbCrLf & ex.Message & vbCrLf & Don.NrDokumentu, False, "", False, False)
                            Potwierdz_Dokument(Don.Identyfikator_Obcy_Dokumentu, False, "Błąd generowania zapisu VAT! " & vbCrLf & ex.Message)
                        End If
                    End Try

                    ' ii counts every attempted document, so failed documents also count toward
                    ' the demo limit of 10.
                    If ii >= 10 And _Czy_Wersja_Demo Then
                        Form_Status_Dodaj_Opis("#CWersja DEMO przenosi max 10 dokumentów!", False, "", False, False)
                        Exit For
                    End If

                Catch ex As Exception
                    ' Catches failures outside the inner block, for example in the status
                    ' messages. The document is still confirmed as failed.
                    Form_Status_Dodaj_Opis("#CBłąd! => " & vbCrLf & ex.Message & Don.NrDokumentu, False, "", False, False)
                    Potwierdz_Dokument(Don.Identyfikator_Obcy_Dokumentu, False, "Błąd! => " & vbCrLf & ex.Message & Don.NrDokumentu)
                End Try
            Next

            ' Logs out once after all documents are processed.
            Wylogowanie(Nothing, False)
            My.Application.DoEvents()

        End If

        TSL_Status.Visible = True
        TSL_Status.Text = ""

    End Sub


    ''' <summary>
    ''' Returns a counterparty for the VAT record. With RadioButton_Nieokreslony checked, it goes
    ''' straight to the !NIEOKREŚLONY! fallback. Otherwise it validates the NIP first. A valid NIP
    ''' creates and saves a new record. An invalid NIP fills the record with ID 1 in memory, and any
    ''' exception falls back to !NIEOKREŚLONY!.
    ''' </summary>
    Public Function Dodaj_KNT_New(ByVal Podmiot As JK_Struktury.Podmiot) As CDNHeal.Kontrahent

        Dim Knt As New CDNHeal.Kontrahent

        If RadioButton_Nieokreslony.Checked Then
            Form_Status_Dodaj_Opis("#PUżyję kontrahenta: !NIEOKREŚLONY!", False, "", False, False)

            Return Uzyj_KNT_Nieokreslony_New(Knt, Podmiot)

        Else

            Try
                sesja_KNT = JK_OPT_Login.CreateSession
                Podmioty = sesja_KNT.CreateObject("CDN.Kontrahenci")
                ' Loaded first so that the invalid-NIP branch has an existing record to fill.
                Knt = Podmioty.Item(" Knt_KntID = 1 ")

                Dim Sprawdzac As Boolean = True
                If sprawdzanie_NIP Then
                    ' A return value of 0 means the country/NIP pair failed validation.
                    If Knt.NumerNIP.SprawdzNIP(Podmiot.Nip_Kraj, Podmiot.Nip) = 0 Then
                        Form_Status_Dodaj_Opis("#PBłędny NIP: " & Podmiot.Nip_Pelny & " !|Akronimem kontrahenta będzie: !NIEOKREŚLONY!", False, "", False, False)
                        Sprawdzac = False
                    End If
                End If
                If Sprawdzac Then

                    Knt = Podmioty.addNew
                    ' The acronym is the country prefix plus the NIP for foreign entries: "DE" and
                    ' "123" give "DE123". For "PL", the acronym is just "123".
                    Knt.Akronim = IIf(Podmiot.Nip_Kraj <> "PL", Podmiot.Nip_Kraj, "") & Podmiot.Nip
                    Knt.NumerNIP.NIPKraj = IIf(Podmiot.Nip_Kraj <> "PL", Podmiot.Nip_Kraj, "")
                    Knt.NumerNIP.NipE = Podmiot.Nip
                    Knt.KrajISO = JK_Oddaj_Kraj_UE_ISO(Podmiot.Adres.Kraj & "")
                    Knt.Finalny = 0

                Else
                    ' The placeholder acronym and the NIP are set only when Podmiot.Kod is
                    ' non-empty.
                    If (Podmiot.Kod & "").Trim <> "" Then
                        Knt.Akronim = "!NIEOKREŚLONY!"
                        Knt.NumerNIP.NIPKraj = IIf(Podmiot.Nip_Kraj <> "PL", Podmiot.Nip_Kraj, "")
                        Knt.NumerNIP.NipE = Podmiot.Nip
                    Else
                        oo()
                    End If
                    Knt.KrajISO = JK_Oddaj_Kraj_UE_ISO(Podmiot.Adres.Kraj & "")
                    Knt.Finalny = 1
                End If

                Knt.Pesel = Podmiot.PESEL

                Dim NIPKraj As String = Knt.NumerNIP.NIPKraj

                ' Export code by country and NIP: foreign with NIP and prefix gives 3, foreign
                ' with NIP and no prefix gives 6, foreign without NIP but with a prefix gives 10.
                ' KrajISO "POLSKA", "PL" or empty gives 0. Foreign with neither NIP nor prefix
                ' leaves Export unchanged. For example, KrajISO "DE", Nip "123" and NIPKraj "DE"
                ' give 3.
                If Knt.KrajISO.Trim.ToUpper <> "POLSKA" And Knt.KrajISO.Trim.ToUpper <> "PL" And Knt.Nip.Trim <> "" And NIPKraj <> "" Then
                    Knt.Export = 3
                Else
                    If Knt.KrajISO.Trim.ToUpper <> "POLSKA" And Knt.KrajISO.Trim.ToUpper <> "PL" And Knt.Nip.Trim <> "" And NIPKraj = "" Then
                        Knt.Export = 6
                    Else
                        If Knt.KrajISO.Trim.ToUpper <> "POLSKA" And Knt.KrajISO.Trim.ToUpper <> "PL" And Knt.Nip.Trim = "" And NIPKraj <> "" Then
                            Knt.Export = 10
                        Else
                            If Knt.KrajISO.Trim.ToUpper = "POLSKA" Or Knt.KrajISO.Trim.ToUpper = "PL" Or Knt.KrajISO.Trim = "" Then
                                Knt.Export = 0
                            End If
                        End If
                    End If
                End If

                Knt.Nazwa1 = Podmiot.Nazwa1
                Knt.Nazwa2 = Podmiot.Nazwa2
                Knt.Nazwa3 = Podmiot.Nazwa3
                Knt.Adres.Ulica = Podmiot.Adres.Ulica
                Knt.Adres.KodPocztowyZKreska = Podmiot.Adres.KodPocztowy
                Knt.Adres.Miasto = Podmiot.Adres.Miasto
                Knt.Adres.Kraj = Podmiot.Adres.Kraj
                ' After a failed NIP check Knt is the existing record with ID 1. It carries the
                ' document's data to the VAT record only and is not saved, as in
                ' Uzyj_KNT_Nieokreslony_New.
                If Sprawdzac Then
                    sesja_KNT.Save()
                    JK_Redukuj_Pamiec()

                    Form_Status_Dodaj_Opis("#ZDodano kontrahenta: " & Podmiot.Nazwa1 & " , NIP: " & IIf(Podmiot.Nip_Kraj <> "PL", Podmiot.Nip_Kraj, "") & Podmiot.Nip, False, "", False, False)
                    ' The saved record is re-read by its acronym through JK_OPT_Sesja. The
                    ' returned object then comes from the session that saves the VAT record.
                    Knt = JK_OPT_Sesja.CreateObject("CDN.Kontrahenci").Item("Knt_Kod='" & Replace(Knt.Akronim, "'", "''") & "'")
                End If


            Catch ex As Exception

                Form_Status_Dodaj_Opis("#PBłąd dodawania kontrahenta: " & Podmiot.Nazwa1 & " , NIP: " & Podmiot.Nip_Pelny & "|Użyję kontrahenta: !NIEOKREŚLONY!", False, "", False, False)

                ' Any failure, including during Save, switches to the fallback. Knt is passed
                ' ByRef and is replaced there.
                Return Uzyj_KNT_Nieokreslony_New(Knt, Podmiot)


            End Try

        End If

        Return Knt

    End Function

    ''' <summary>
    ''' Loads the record coded !NIEOKREŚLONY! in a new sesja_KNT and overwrites its NIP, names and
    ''' address with the document's data. Unlike Dodaj_KNT_New, it does not copy the country. This
    ''' method never saves its session. Because the parameter is ByRef, the caller's variable also
    ''' points to the returned object.
    ''' </summary>
    Private Function Uzyj_KNT_Nieokreslony_New(ByRef rKontrahent_KNT As CDNHeal.Kontrahent, ByVal Podmiot As JK_Struktury.Podmiot) As CDNHeal.Kontrahent

        sesja_KNT = JK_OPT_Login.CreateSession
        rKontrahent_KNT = sesja_KNT.CreateObject("CDN.Kontrahenci").Item("Knt_Kod='!NIEOKREŚLONY!'")

        rKontrahent_KNT.NipE = Podmiot.Nip_Pelny
        rKontrahent_KNT.Nazwa1 = Podmiot.Nazwa1
        rKontrahent_KNT.Nazwa2 = Podmiot.Nazwa2
        rKontrahent_KNT.Nazwa3 = Podmiot.Nazwa3
        rKontrahent_KNT.Adres.Ulica = Podmiot.Adres.Ulica
        rKontrahent_KNT.Adres.KodPocztowyZKreska = Podmiot.Adres.KodPocztowy
        rKontrahent_KNT.Adres.Miasto = Podmiot.Adres.Miasto

        Return rKontrahent_KNT
    End Function
#End Region

#End Region

    ''' <summary>
    ''' Any date change made after loading enables saving again.
    ''' </summary>
    Private Sub DTP_Od_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DTP_Od.ValueChanged
        If _load Then Exit Sub
        Button_Zapisz.Enabled = True
    End Sub

    Private Sub DTP_Do_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DTP_Do.ValueChanged
        If _load Then Exit Sub
        Button_Zapisz.Enabled = True
    End Sub

    ''' <summary>
    ''' Enables saving again after loading, like the date handlers.
    ''' </summary>
    Private Sub CheckBox1_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox1.CheckedChanged
        If _load Then Exit Sub
        Button_Zapisz.Enabled = True
    End Sub

    Private Sub DTP_Od_MouseHover(sender As Object, e As EventArgs) Handles DTP_Od.MouseHover

    End Sub

    Private Sub CheckBox1_MouseHover(sender As Object, e As EventArgs) Handles CheckBox1.MouseHover

    End Sub


End Class
