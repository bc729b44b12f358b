' Imports VAT invoices from a remote document API into _Dokumenty and reports processing results
' back to that API. Importuj_Dane drives the flow: it reads the credentials and organisation from
' settings through Rejestr_Odczytaj, gets a bearer token with Get_Token, lists the documents in
' the form's date range with Get_Documents, and fetches each qualifying invoice with Get_Document
' before mapping it into a JK_Struktury.Dokument_VAT_Class. Each parsed JSON response is wrapped
' under a "root" property, converted to XML with Json.NET, then walked node by node with
' case-insensitive name matching. The module-level _Token and _Firma are set by Importuj_Dane and
' read by the functions that call the document API, so Get_Documents, Get_Document, Get_partners
' and Potwierdz_Dokument depend on an import having set them first. Request failures are reported
' through _Bledy_Obsluga_Komunikatow_Catch, after which the functions return Nothing or an empty
' string, which Importuj_Dane checks before going on.
Imports System.IO
Imports System.Net
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports JK_Bibliotekax_4
Imports Newtonsoft.Json
Module Module_Wflow

    Public _load As Boolean = True
    ''' <summary>
    ''' Result of Importuj_Dane: reset at the start of each import and filled with one entry per
    ''' fetched invoice.
    ''' </summary>
    Public _Dokumenty As JK_Struktury.Dokumenty_VAT_Class
    ''' <summary>
    ''' Bearer token sent in the Authorization header of every document request; set only when a
    ''' token response contains access_token, otherwise it keeps its earlier value.
    ''' </summary>
    Dim _Token As String = ""
    ''' <summary>
    ''' Organisation segment placed between the API address and "/documents" in each request URL.
    ''' </summary>
    Dim _Firma As String = ""

    ''' <summary>
    ''' Mirrors one entry of the document list response, keeping only the fields used to decide
    ''' whether to fetch the full document.
    ''' </summary>
    Structure Dokumenty_Class

        Structure Dokument_Class

            Structure _type_Class
                Dim kind As String
            End Structure
            Dim id As String
            Dim _type As _type_Class
            Dim invoiceType As String
            Dim flowStatus As String
        End Structure
        Dim items As List(Of Dokument_Class)

    End Structure

    ''' <summary>
    ''' Runs the whole import, and the order matters: the token and organisation must be stored
    ''' before any document request, and the list must be read before individual documents can be
    ''' fetched by id.
    ''' </summary>
    Sub Importuj_Dane()

        Module_Form_Status.Form_Status_Dodaj_Opis("Rozpoczynam wczytywanie danych z API...", False, "", False, False)
        ' Cleared first so that documents from a previous run are not kept alongside the new ones.
        _Dokumenty = Nothing
        Dim _ClientID As String = Rejestr_Odczytaj("ClientID", False).ToString.Trim
        Dim _ClientID_Secret As String = Rejestr_Odczytaj("ClientID_Secret", False).ToString.Trim
        _Firma = Rejestr_Odczytaj("Organizacja", False).ToString.Trim
        Dim x As Xml.XmlNode = Get_Token(_ClientID, _ClientID_Secret)
        ' Nothing means Get_Token hit an exception it has already reported; a node without
        ' children means the response body had no fields at all.
        If x Is Nothing OrElse x.HasChildNodes = False Then
            oo()
            Module_Form_Status.Form_Status_Dodaj_Opis("Koniec wczytywania danych z API..", False, "", False, False)
            Return
        End If
        ' A successful token response carries several fields, access_token among them. A body with
        ' a single field, or with an error field, is treated as an error and its first field's name
        ' and text are shown.
        If x.ChildNodes.Count = 1 OrElse x("error") IsNot Nothing Then
            Module_Form_Status.Form_Status_Dodaj_Opis("#CBłąd pobierania tokenu! " & x.ChildNodes(0).Name & " --> " & x.ChildNodes(0).InnerText, False, "", False, False)
            Module_Form_Status.Form_Status_Dodaj_Opis("Koniec wczytywania danych z API..", False, "", False, False)
            oo()
            Return
        End If

        ' The name is matched case-insensitively, so "Access_Token" would also be accepted.
        For Each n As Xml.XmlNode In x.ChildNodes
            If n.Name.ToUpper = "access_token".ToUpper Then
                _Token = n.InnerText
                Exit For
            End If
        Next

        ' Both ends of the date range come from the form's pickers; only the first page is
        ' requested, with room for up to 10000 documents.
        Dim _Doc_JSON As String = Get_Documents(Form1.DTP_Od.Value, Form1.DTP_Do.Value, 10000)
        ' Get_Documents reports a failed request and returns an empty string, so the import ends here.
        If _Doc_JSON = "" Then
            Module_Form_Status.Form_Status_Dodaj_Opis("Koniec wczytywania danych z API..", False, "", False, False)
            Return
        End If

        Dim _documents As New List(Of Dokumenty_Class.Dokument_Class)
        ' DeserializeXmlNode needs a single root property, so the response is wrapped as the value
        ' of "root".
        _Doc_JSON = "{ ""root"": " + _Doc_JSON + " } "

        Dim doc As Xml.XmlDocument = JsonConvert.DeserializeXmlNode(_Doc_JSON)
        ' After wrapping, the first child of the XmlDocument is the root element that holds the
        ' response's top-level fields.
        Dim root As Xml.XmlNode = doc.ChildNodes(0)
        ' Json.NET turns each element of a JSON array into a repeated XML element of the same
        ' name, so {"items":[{"id":"1"},{"id":"2"}]} yields two <items> nodes and therefore two
        ' list entries.
        For Each node As Xml.XmlNode In root.ChildNodes
            If node.Name.ToUpper = "items".ToUpper Then
                ' A new entry for each <items> node; any field the response leaves out stays
                ' Nothing.
                Dim elem As New Dokumenty_Class.Dokument_Class
                For Each n_cld As Xml.XmlNode In node.ChildNodes
                    Select Case n_cld.Name.ToUpper
                        Case "id".ToUpper
                            elem.id = n_cld.InnerText
                        Case "type".ToUpper
                            Dim _type As New Dokumenty_Class.Dokument_Class._type_Class
                            For Each n_cld_cld As Xml.XmlNode In n_cld.ChildNodes
                                Select Case n_cld_cld.Name.ToUpper
                                    Case "kind".ToUpper
                                        _type.kind = n_cld_cld.InnerText

                                End Select
                            Next
                            elem._type = _type

                        Case "invoiceType".ToUpper
                            elem.invoiceType = n_cld.InnerText
                        Case "flowStatus".ToUpper
                            elem.flowStatus = n_cld.InnerText

                        Case Else
                            oo()
                    End Select
                Next
                _documents.Add(elem)
            End If
        Next

        ' Only tax invoices are fetched: one waiting for export (SendToERPWaiting) always
        ' qualifies, and one already exported (SentToERP) qualifies only while CheckBox1 is
        ' checked.
        For Each n As Dokumenty_Class.Dokument_Class In _documents

            If n.invoiceType.ToUpper = "TaxInvoice".ToUpper And (n.flowStatus.ToUpper = "SendToERPWaiting".ToUpper Or (n.flowStatus.ToUpper = "SentToERP".ToUpper And Form1.CheckBox1.Checked = True)) Then
                Dim _jsontext As String = Get_Document(n.id)
                ' Get_Document reports a failed request and returns an empty string; that document is skipped.
                If _jsontext = "" Then Continue For
                _jsontext = "{ ""root"": " + _jsontext + " } "

                Dim doc2 As Xml.XmlDocument = JsonConvert.DeserializeXmlNode(_jsontext)
                Dim root2 As Xml.XmlNode = doc2.ChildNodes(0)
                ' Each qualifying document is mapped field by field from the detail response into
                ' a new VAT document.
                Dim elem As New JK_Struktury.Dokument_VAT_Class
                For Each node1 As Xml.XmlNode In root2.ChildNodes

                    Select Case node1.Name.ToUpper
                        Case "id".ToUpper
                            elem.Identyfikator_Obcy_Dokumentu = node1.InnerText
                        Case "type".ToUpper
                            For Each n_cld As Xml.XmlNode In node1.ChildNodes
                                Select Case n_cld.Name.ToUpper
                                    Case "kind".ToUpper
                                        ' A kind of IncomingInvoice goes to the purchase register
                                        ' ("Zakup"); any other kind, including a missing match,
                                        ' goes to the sales register ("Sprzedaż").
                                        elem.TypRejestru = IIf(n_cld.InnerText.ToUpper = "IncomingInvoice".ToUpper, JK_Struktury.Dokument_VAT_Class._TypRejestru.Zakupowy, JK_Struktury.Dokument_VAT_Class._TypRejestru.Sprzedażowy)
                                        elem.Rejestr = IIf(n_cld.InnerText.ToUpper = "IncomingInvoice".ToUpper, "Zakup", "Sprzedaż")

                                End Select
                            Next

                        Case "number".ToUpper
                            elem.NrDokumentu = node1.InnerText
                        Case "issueDate".ToUpper
                            ' The issue date is also used as the operation date and the entry
                            ' date, because the response is not read for separate values.
                            elem.DataWystawienia = node1.InnerText
                            elem.DataOperacji = elem.DataWystawienia
                            elem.DataZapisu = elem.DataWystawienia
                        Case "dueDate".ToUpper
                            elem.Termin = node1.InnerText
                        Case "currency".ToUpper
                            elem.Waluta = node1.InnerText
                        Case "partnerVAT".ToUpper
                            elem.Podmiot.NIP_rozbij_na_NIP_i_kraj(node1.InnerText)
                        Case "partnerName".ToUpper
                            elem.Podmiot.Nazwa_rozbij_na_123(node1.InnerText)
                        Case "partnerAddress".ToUpper
                            elem.Podmiot.Adres.Ulica = node1.InnerText
                        Case "partnerEmail".ToUpper
                            elem.Podmiot.Adres.Email = node1.InnerText
                        Case "accountNo".ToUpper
                            elem.Podmiot.KontaBankowe_AddNew(node1.InnerText)
                        Case "description".ToUpper
                            elem.Kategoria_Opis = node1.InnerText
                        ' The payment method code sits two levels down, as payment, then
                        ' paymentMethod, then code.
                        Case "payment".ToUpper
                            For Each n_cld As Xml.XmlNode In node1.ChildNodes
                                Select Case n_cld.Name.ToUpper
                                    Case "paymentMethod".ToUpper
                                        For Each n_cld_cld As Xml.XmlNode In n_cld.ChildNodes
                                            Select Case n_cld_cld.Name.ToUpper
                                                Case "code".ToUpper
                                                    elem.FormaPlatnosci = n_cld_cld.InnerText
                                            End Select
                                        Next
                                    Case Else
                                        oo()
                                End Select
                            Next
                            ' When no code was found, an empty string is stored instead of
                            ' Nothing, so later code can read the field as text.
                            If IsNothing(elem.FormaPlatnosci) Then
                                elem.FormaPlatnosci = ""
                            End If
                        ' Each element of the VATs array becomes its own <vaTs> node, so this
                        ' branch runs once per VAT row, and a fresh row is built every time.
                        Case "vaTs".ToUpper
                            Dim elem_rate As New JK_Struktury.Dokument_VAT_Class.Pozycja
                            For Each n_cld As Xml.XmlNode In node1.ChildNodes
                                Select Case n_cld.Name.ToUpper
                                    Case "rate".ToUpper
                                        ' The first rate starts the row; if a second rate turns up
                                        ' in the same node, the row built so far is added at that
                                        ' point and the second rate is not stored.
                                        If IsNothing(elem_rate.StawkaVAT) Then
                                            elem_rate = New JK_Struktury.Dokument_VAT_Class.Pozycja
                                            elem_rate.StawkaVAT = n_cld.InnerText
                                        Else
                                            elem.Pozycje_AddNew(elem_rate)
                                        End If
                                    Case "type".ToUpper
                                        ' Exempt maps to Zwolniona, either reduced rate maps to
                                        ' Obniżona, and every other type, including an unknown
                                        ' one, maps to Standardowa.
                                        Select Case n_cld.InnerText.ToUpper
                                            Case "Exempt".ToUpper
                                                elem_rate.StawkaVAT_Flaga = JK_Struktury.StawkaVAT_Flaga_Enum.Zwolniona
                                            Case "FirstReduced".ToUpper, "SecondReduced".ToUpper
                                                elem_rate.StawkaVAT_Flaga = JK_Struktury.StawkaVAT_Flaga_Enum.Obniżona
                                            Case Else
                                                elem_rate.StawkaVAT_Flaga = JK_Struktury.StawkaVAT_Flaga_Enum.Standardowa
                                        End Select
                                    Case "base".ToUpper
                                        ' The point is replaced with a comma before assignment, so
                                        ' a base of 123.45 is passed on as 123,45.
                                        elem_rate.Netto_Wal = n_cld.InnerText.Replace(".", ",")
                                    Case "tax".ToUpper
                                        elem_rate.VAT_Wal = n_cld.InnerText.Replace(".", ",")
                                End Select
                            Next
                            ' A row is added only if a rate was read, so a VAT node with no rate
                            ' adds nothing.
                            If Not IsNothing(elem_rate.StawkaVAT) Then
                                elem.Pozycje_AddNew(elem_rate)
                            End If

                        Case Else
                            oo()
                    End Select
                Next
                ' The document is added even if some fields were missing from the response.
                _Dokumenty.AddNew(elem)

            End If
        Next


        ' Dokumenty_VAT stays Nothing when no document was added, which is the "no documents"
        ' case.
        If Not IsNothing(_Dokumenty.Dokumenty_VAT) Then
            Form_Status_Dodaj_Opis("Wczytano dane z API (dokumentów: " & _Dokumenty.Dokumenty_VAT.Length & ").", False, "", False, False)
        Else
            Form_Status_Dodaj_Opis("#PBrak dokumentów do wczytania z API.", False, "", False, False)
        End If

    End Sub


    ''' <summary>
    ''' Performs a client-credentials token request and returns the root XML node, whose children
    ''' are the fields of the token response, or Nothing after a reported exception.
    ''' </summary>
    Function Get_Token(_client_id As String, _client_secret As String) As Xml.XmlNode
        Try


            Dim httpClient As HttpClient = New HttpClient()
            Dim request As HttpRequestMessage = New HttpRequestMessage()

            request.Method = HttpMethod.Post
            ' The token endpoint comes from the Adres_Token setting.
            request.RequestUri = New Uri(Rejestr_Odczytaj("Adres_Token", False).ToString.Trim)

            request.Content = New FormUrlEncodedContent(New Dictionary(Of String, String) From {
            {"client_id", _client_id},
            {"client_secret", _client_secret},
            {"grant_type", "client_credentials"},
            {"scope", "uccl_common_api"}})

            ' Blocks until the response arrives. The status code is not checked, so an error body
            ' is parsed the same way and recognised in Importuj_Dane by its fields.
            Dim resp As Task(Of HttpResponseMessage) = httpClient.SendAsync(request)
            resp.Wait()


            Dim result As HttpResponseMessage = resp.Result

            Dim _jsontext As String = result.Content.ReadAsStringAsync().Result

            ' The wrapper gives the JSON a single root property, which DeserializeXmlNode needs in
            ' order to build one root element.
            Dim doc As Xml.XmlDocument = JsonConvert.DeserializeXmlNode("{ ""root"": " + _jsontext + " } ")

            Dim root As Xml.XmlNode = doc.ChildNodes(0)

            Return root
        Catch ex As Exception
            _Bledy_Obsluga_Komunikatow_Catch("#CBłąd pobierania Tokenu", ex, JK_Funkcje_Graficzne._Tlo.Czerwony, JK_Funkcje_Graficzne._Ikona.Blad)
            Return Nothing
        End Try


    End Function


    ''' <summary>
    ''' Returns the raw JSON list of documents issued between the two dates, inclusive at both ends,
    ''' or an empty string after a reported exception.
    ''' </summary>
    Function Get_Documents(_Data_Od As DateTime, _Data_Do As DateTime, _Ile_Dokumentow As Integer) As String
        Try


            ' These ServicePointManager settings are process-wide, so once set they also apply to
            ' later requests.
            ServicePointManager.Expect100Continue = True
            ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12


            ' Dates are formatted as yyyy-MM-dd inside the query filter; _Ile_Dokumentow becomes
            ' pageSize, and page is always 0.
            Dim request As HttpWebRequest = HttpWebRequest.Create(Rejestr_Odczytaj("Adres_API", False).ToString.Trim & _Firma & "/documents?query=issueDate >= """ & Format(_Data_Od, "yyyy-MM-dd") & """ And issueDate <= """ & Format(_Data_Do, "yyyy-MM-dd") & """&pageSize=" & _Ile_Dokumentow & "&page=0")


            request.Method = "Get"
            request.Accept = "application/json, text/json, application/xml, text/xml"
            request.Headers.Add("Authorization", "Bearer " & _Token)



            ' GetResponse throws for an error status, so an HTTP error ends up in the Catch block
            ' and is returned as an empty string.
            Dim response As HttpWebResponse = request.GetResponse()

            Dim _jsontext As String

            Using reader As StreamReader = New StreamReader(response.GetResponseStream())
                _jsontext = reader.ReadToEnd()
                oo()
                Return _jsontext

            End Using
        Catch ex As Exception
            _Bledy_Obsluga_Komunikatow_Catch("#CBłąd pobierania listy dokumentów", ex, JK_Funkcje_Graficzne._Tlo.Czerwony, JK_Funkcje_Graficzne._Ikona.Blad)
            Return ""
        End Try

    End Function


    ''' <summary>
    ''' Returns the raw JSON of one document looked up by its API id, or an empty string after a
    ''' reported exception.
    ''' </summary>
    Function Get_Document(_documentId As String) As String


        Try
            ServicePointManager.Expect100Continue = True
            ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12


            Dim request As HttpWebRequest = HttpWebRequest.Create(Rejestr_Odczytaj("Adres_API", False).ToString.Trim & _Firma & "/documents/" & _documentId)


            request.Method = "Get"
            request.Accept = "application/json, text/json, application/xml, text/xml"
            request.Headers.Add("Authorization", "Bearer " & _Token)



            Dim response As HttpWebResponse = request.GetResponse()

            Dim _jsontext As String

            Using reader As StreamReader = New StreamReader(response.GetResponseStream())
                _jsontext = reader.ReadToEnd()
                oo()
                Return _jsontext

            End Using

        Catch ex As Exception
            _Bledy_Obsluga_Komunikatow_Catch("#CBłąd pobierania dokumentu", ex, JK_Funkcje_Graficzne._Tlo.Czerwony, JK_Funkcje_Graficzne._Ikona.Blad)
            Return ""
        End Try


    End Function


    ''' <summary>
    ''' Follows the same request pattern as Get_Document and returns the response body, or an empty
    ''' string after a reported exception.
    ''' </summary>
    Function Get_partners(_partnerId As String) As String

        Try

        ServicePointManager.Expect100Continue = True
        ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12


        Dim request As HttpWebRequest = HttpWebRequest.Create("https://api.wflow.com/api/" & _Firma & "/documents?id = """ + _partnerId + """ ")


        request.Method = "Get"
        request.Accept = "application/json, text/json, application/xml, text/xml"
        request.Headers.Add("Authorization", "Bearer " & _Token)



        Dim response As HttpWebResponse = request.GetResponse()

        Dim _jsontext As String

        Using reader As StreamReader = New StreamReader(response.GetResponseStream())
            _jsontext = reader.ReadToEnd()
                oo()
                Return _jsontext

        End Using

        Catch ex As Exception
            _Bledy_Obsluga_Komunikatow_Catch("#CBłąd pobierania listy dokumentów", ex, JK_Funkcje_Graficzne._Tlo.Czerwony, JK_Funkcje_Graficzne._Ikona.Blad)
            Return ""
        End Try


    End Function


    ''' <summary>
    ''' Tells the API whether exporting a document succeeded, using the id stored in
    ''' Identyfikator_Obcy_Dokumentu during the import; errors are reported, and the caller gets no
    ''' result.
    ''' </summary>
    Sub Potwierdz_Dokument(_Identyfikator_Obcy_Dokumentu As String, _Status_OK As Boolean, _Komunikat As String)
        Try


            ServicePointManager.Expect100Continue = True
            ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12

            ' Spaces in the message become "+", the query-string form of a space, so "Zapisano OK"
            ' is sent as Zapisano+OK; success is sent as true or false.
            Dim request As HttpWebRequest = HttpWebRequest.Create(Rejestr_Odczytaj("Adres_API", False).ToString.Trim & _Firma & "/documents/" & _Identyfikator_Obcy_Dokumentu & "/task/Export/processed?success=" & IIf(_Status_OK, "true", "false") & "&message=" + _Komunikat.Replace(" ", "+"))


            request.Method = "Put"
            request.Accept = "application/json, text/json, application/xml, text/xml"
            request.Headers.Add("Authorization", "Bearer " & _Token)



            Dim response As HttpWebResponse = request.GetResponse()

            Dim _jsontext As String

            ' The response body is read but not used; only an exception signals that the
            ' confirmation failed.
            Using reader As StreamReader = New StreamReader(response.GetResponseStream())
                _jsontext = reader.ReadToEnd()
                oo()

            End Using
        Catch ex As Exception
            _Bledy_Obsluga_Komunikatow_Catch("#CBłąd potwierdzenia dokumentu", ex, JK_Funkcje_Graficzne._Tlo.Czerwony, JK_Funkcje_Graficzne._Ikona.Blad)

        End Try

    End Sub

End Module
