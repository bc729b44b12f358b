Imports JK_Bibliotekax_4
Imports JK_Bibliotekax_4.JK_Struktury

''' <summary>
''' Each test wraps its Srodowisko in a Using block, so the temp folder, the wFlow process and Form1
''' are released even when an assertion fails. The tests share Form1's default instance and the
''' parameters set by Rejestr_Zapisz, which is why parallel runs are disabled.
''' </summary>
Public Class Testy

    <Fact>
    Sub Start_otwiera_okno_z_firmami_Optimy_i_biezacym_miesiacem()
        Using S As New Srodowisko({})
            Assert.Equal("Import VAT z Wflow", S.Forma.Text)
            Assert.Equal({"Firma Demo;DEMO"}, S.Forma.ComboBox_Bazy_Wielofirmowosc.Items.Cast(Of String))
            Assert.Equal("Firma Demo;DEMO", S.Forma.ComboBox_Bazy_Wielofirmowosc.Text)
            ' The expected range is the current month. For a day in February 2026, adding one
            ' month to 1 February and subtracting a day gives 28 February.
            Dim Pierwszy As New Date(Today.Year, Today.Month, 1)
            Assert.Equal(Pierwszy, S.Forma.DTP_Od.Value.Date)
            Assert.Equal(Pierwszy.AddMonths(1).AddDays(-1), S.Forma.DTP_Do.Value.Date)
            ' This environment runs as the demo version, and the ten-document limit test below
            ' depends on that.
            Assert.True(_Czy_Wersja_Demo)
            Assert.Contains(MyApp_Par_Dodatkowe.Lista, Function(p) p.Nazwa = "ClientID" And p.Grupa = "wFLOW")
        End Using
    End Sub

    <Fact>
    Sub Import_zapisuje_dokumenty_w_rejestrach_i_potwierdza_je_w_wFlow()
        ' Reszta starts with a comma and follows the default fields, so it repeats keys such as
        ' vaTs and type. The 8% line asserted below shows that the later value wins. Documents 3
        ' (SentToERP) and 4 (pro forma) must not be saved.
        Using S As New Srodowisko({
            Srodowisko.Dokument("1", "PL5260250274", ",""currency"":""EUR"",""dueDate"":""2026-12-20"",""vaTs"":[{""rate"":23,""type"":""Standard"",""base"":1234.56,""tax"":283.95},{""rate"":8,""type"":""FirstReduced"",""base"":100,""tax"":8}]"),
            Srodowisko.Dokument("2", "DE 123456789", ",""type"":{""kind"":""OutgoingInvoice""},""currency"":""PLN"",""payment"":{""paymentMethod"":{""code"":""gotówka""}},""vaTs"":[{""rate"":0,""type"":""Exempt"",""base"":50,""tax"":0}]"),
            Srodowisko.Dokument("3", "PL5260250274", ",""flowStatus"":""SentToERP"""),
            Srodowisko.Dokument("4", "PL5260250274", ",""invoiceType"":""ProformaInvoice""")})
            S.Importuj()

            Dim Zapisy = S.Zapisy()
            Assert.Equal({"FZ/1", "FZ/2"}, Zapisy.Select(Function(z) z.Element("Dokument").Value))
            Dim Zakup = Zapisy(0)
            Assert.Equal("Zakup", Zakup.Element("Rejestr").Value)
            ' The ID differs from 1, which the NIEOKRESLONY test shows belongs to !NIEOKREŚLONY!.
            Assert.Equal("2", Zakup.Element("PodID").Value)
            Assert.Equal("2026-12-20T00:00:00", Zakup.Element("Termin").Value)
            Assert.Equal("EUR", Zakup.Element("Waluta").Element("Symbol").Value)
            Assert.Equal("przelew", Zakup.Element("FormaPlatnosci").Element("Nazwa").Value)
            ' Each VAT line is read as rate|net|VAT|flag. The Standard type gives flag 0 and
            ' FirstReduced gives flag 1.
            Assert.Equal({"23|1234.56|283.95|0", "8|100|8|1"}, Zakup.Descendants("VATElement").Select(Function(e) e.Element("Stawka").Value & "|" & e.Element("Netto").Value & "|" & e.Element("VAT").Value & "|" & e.Element("Flaga").Value))
            Dim Sprzedaz = Zapisy(1)
            Assert.Equal("Sprzedaż", Sprzedaz.Element("Rejestr").Value)
            Assert.Equal("gotówka", Sprzedaz.Element("FormaPlatnosci").Element("Nazwa").Value)
            Assert.Equal(CInt(StawkaVAT_Flaga_Enum.Zwolniona).ToString, Sprzedaz.Descendants("Flaga").Single.Value)
            ' The space in "DE 123456789" is dropped.
            Assert.Equal("DE123456789", Sprzedaz.Element("NipE").Value)
            ' A PLN document gets no Waluta element.
            Assert.Null(Sprzedaz.Element("Waluta"))
            Assert.Contains(Sprzedaz.Document.Descendants("Kontrahent"), Function(k) k.Element("ID").Value = Sprzedaz.Element("PodID").Value And k.Element("Akronim").Value = "DE123456789")
            ' The count is 2, so the skipped documents are not counted.
            Assert.Contains("Wczytano dane z API (dokumentów: 2).", S.Status())
            ' Potwierdzenia kills the wFlow process, so it must be the last call against it. Each
            ' line carries the number, the wFlow id and a VaN_ID in record order.
            Assert.Equal({"Potwierdzenie FZ/1 (1): success=true, message=Wyslano do Optimy, VaN_ID=1", "Potwierdzenie FZ/2 (2): success=true, message=Wyslano do Optimy, VaN_ID=2"}, S.Potwierdzenia())
        End Using
    End Sub

    <Fact>
    Sub Parametry_zmienione_w_oknie_dzialaja_takze_po_ponownym_starcie()
        Using S As New Srodowisko({Srodowisko.Dokument("1", "PL5260250274", ",""payment"":{""paymentMethod"":{""code"":""cash""}}")})
            S.Forma._Form_Opcje.Show()
            ' Finds the single grid row whose second cell holds the name and returns its third
            ' cell. Single throws if the name is missing or repeated.
            Dim Wartosc = Function(Nazwa As String) S.Forma._Form_Opcje.DGV.Rows.Cast(Of DataGridViewRow).Single(Function(r) r.Cells(1).Value = Nazwa).Cells(2)
            Assert.Equal("org", Wartosc("Organizacja").Value)
            Assert.IsType(Of DataGridViewComboBoxCell)(Wartosc("Czy przepisywać formę płatnoći z Kontrahenta"))
            Wartosc("Czy przepisywać formę płatnoći z Kontrahenta").Value = "Tak"
            Wartosc("Ustaw domyślny kod JPK (np. MR_UZ) lub wpisz BRAK aby pominąć").Value = "MR_UZ"
            S.Forma._Form_Opcje.Hide()
            ' A fresh Form1 instance is built here, so the edited values must have been saved by
            ' the grid edits, not kept in the old form.
            S.Uruchom_Program()
            S.Importuj()

            Dim Zapis = S.Zapisy().Single
            ' The document pays in cash, yet with the option set to Tak the record takes
            ' "przelew".
            Assert.Equal("przelew", Zapis.Element("FormaPlatnosci").Element("Nazwa").Value)
            Assert.Equal("MR_UZ", Zapis.Element("KodyJPK").Value)
        End Using
    End Sub

    <Fact>
    Sub Brakujacy_kontrahent_z_blednym_NIP_em_albo_przy_opcji_NIEOKRESLONY_trafia_na_NIEOKRESLONEGO()
        ' Document 2 is dated November, so only the second import, which starts on 1 November,
        ' picks it up.
        Using S As New Srodowisko({Srodowisko.Dokument("1", "PL1234567890"), Srodowisko.Dokument("2", "PL7770000005", ",""issueDate"":""2026-11-02""")})
            S.Importuj()
            Assert.Contains("Błędny NIP: PL1234567890 !", S.Status())
            S.Forma.RadioButton_Nieokreslony.Checked = True
            S.Importuj(#11/1/2026#)

            ' Both records go to contractor 1 and keep the partner name. Only the record with the
            ' accepted NIP keeps it; the rejected one is left blank.
            Assert.Equal({"1|Kontrahent 1|", "1|Kontrahent 2|PL7770000005"}, S.Zapisy().Select(Function(z) z.Element("PodID").Value & "|" & z.Element("Nazwa1").Value & "|" & z.Element("NipE").Value))
            Dim Kontrahenci = S.Zapisy().First.Document.Descendants("Kontrahent")
            ' No contractor is added; the first is !NIEOKREŚLONY!.
            Assert.Equal(2, Kontrahenci.Count)
            Assert.Equal("!NIEOKREŚLONY!", Kontrahenci.First.Element("Nazwa1").Value)
        End Using
    End Sub

    <Fact>
    Sub Ponowny_import_z_zaznaczonym_polem_odrzuca_duplikat_i_zglasza_go_do_wFlow()
        Using S As New Srodowisko({Srodowisko.Dokument("1", "PL5260250274"), Srodowisko.Dokument("2", "PL5260250274", ",""flowStatus"":""SentToERP""")})
            S.Importuj()
            S.Forma.CheckBox1.Checked = True
            ' With CheckBox1 set, the import also fetches SentToERP documents. FZ/1 is rejected as
            ' a duplicate and FZ/2 is saved for the first time.
            S.Importuj()

            Assert.Equal({"FZ/1", "FZ/2"}, S.Zapisy().Select(Function(z) z.Element("Dokument").Value))
            Assert.Contains("Błąd generowania zapisu VAT! - duplikacja z dokumentem(ami): Zakup FZ/1", S.Status())
            ' The rejection is sent back to wFlow with the same message.
            Assert.Contains("Potwierdzenie FZ/1 (1): success=false, message=Błąd generowania zapisu VAT! - duplikacja z dokumentem(ami): Zakup FZ/1", S.Potwierdzenia())
        End Using
    End Sub

    <Fact>
    Sub Odrzucony_token_bledna_organizacja_albo_brak_dokumentow_niczego_nie_importuje()
        Using S As New Srodowisko({Srodowisko.Dokument("1", "PL5260250274")})
            S.Importuj()
            S.Forma.CheckBox1.Checked = True
            ' The wrong secret makes the token request fail with invalid_client.
            Rejestr_Zapisz("ClientID_Secret", "zly", False)
            S.Importuj()
            Assert.Contains("Błąd pobierania tokenu! error --> invalid_client", S.Status())
            Rejestr_Zapisz("ClientID_Secret", "sekret", False)
            ' The token succeeds but the document list for the unknown organisation fails.
            Rejestr_Zapisz("Organizacja", "inna", False)
            S.Importuj(#11/1/2026#)
            Assert.Contains("Błąd pobierania listy dokumentów", S.Status())
            Rejestr_Zapisz("Organizacja", "org", False)
            ' January holds no documents.
            S.Importuj(#1/1/2026#, #1/31/2026#)
            Assert.Contains("Brak dokumentów do wczytania z API.", S.Status())

            ' Only the first import wrote a record and confirmed it.
            Assert.Single(S.Zapisy())
            Assert.Single(S.Potwierdzenia())
        End Using
    End Sub

    <Fact>
    Sub Wersja_demo_konczy_po_dziesiatym_dokumencie()
        ' The Integer i is converted to the Id string, giving ids 1 to 11.
        Using S As New Srodowisko(Enumerable.Range(1, 11).Select(Function(i) Srodowisko.Dokument(i, "PL5260250274")))
            S.Importuj()
            Assert.Equal(10, S.Zapisy().Count)
            ' The logout line still follows the limit message.
            Assert.EndsWith("Wersja DEMO przenosi max 10 dokumentów!" & vbLf & "Wylogowano z Optimy.", S.Status())
        End Using
    End Sub

    <Fact>
    Sub Zmiana_daty_albo_pola_wlacza_import_po_imporcie_ale_nie_w_trakcie_ladowania()
        Using S As New Srodowisko({})
            S.Importuj()
            Assert.False(S.Forma.Button_Zapisz.Enabled)
            ' Changing a date after an import re-enables the button.
            S.Forma.DTP_Do.Value = #12/30/2026#
            Assert.True(S.Forma.Button_Zapisz.Enabled)
            S.Forma.Button_Zapisz.Enabled = False
            S.Forma.CheckBox1.Checked = True
            Assert.True(S.Forma.Button_Zapisz.Enabled)
            S.Forma.Button_Zapisz.Enabled = False
            ' While _load is True, date changes leave the button alone. The flag is reset straight
            ' after so later events behave normally.
            _load = True
            S.Forma.DTP_Od.Value = #11/1/2026#
            _load = False
            Assert.False(S.Forma.Button_Zapisz.Enabled)
        End Using
    End Sub

    <Fact>
    Sub Import_trafia_do_firmy_wybranej_w_oknie_a_bez_licencji_wybor_nie_wlacza_importu()
        Using S As New Srodowisko({Srodowisko.Dokument("1", "PL5260250274")}, {"DEMO", "DRUGA"})
            S.Forma.Button_Zapisz.Enabled = False
            S.Forma.ComboBox_Bazy_Wielofirmowosc.SelectedIndex = 1
            Assert.False(S.Forma.Button_Zapisz.Enabled)
            ' Starting on 1 November still covers the December document, and the record lands only
            ' in DRUGA.
            S.Importuj(#11/1/2026#)
            Assert.Empty(S.Zapisy("DEMO"))
            Assert.Single(S.Zapisy("DRUGA"))
        End Using
    End Sub

    <Fact>
    Sub NIP_i_nazwa_z_wFlow_rozdzielaja_sie_na_pola_podmiotu()
        Dim P As New Podmiot
        ' A letter prefix becomes the country and the space is removed.
        P.NIP_rozbij_na_NIP_i_kraj("DE 123456789")
        Assert.Equal("DE|123456789", P.Nip_Kraj & "|" & P.Nip)
        ' Without a prefix the country is empty and the dashes are dropped.
        P.NIP_rozbij_na_NIP_i_kraj("123-456-78-90")
        Assert.Equal("|1234567890", P.Nip_Kraj & "|" & P.Nip)
        ' Thirteen ten-character words plus twelve spaces make 142 characters. The expected parts
        ' are 43, 43 and 50 characters long.
        P.Nazwa_rozbij_na_123(String.Join(" ", Enumerable.Repeat("Słowo12345", 13)))
        Assert.Equal({43, 43, 50}, {P.Nazwa1.Length, P.Nazwa2.Length, P.Nazwa3.Length})
    End Sub

End Class
