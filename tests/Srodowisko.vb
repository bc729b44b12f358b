Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Xml.Linq
Imports JK_Bibliotekax_4

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The program as a user runs it: the Optima stand-in on a copy of the seed data in the test's folder,
''' the wFlow stand-in on a free port with the test's documents, the parameters pointing at it, and
''' Form1's default instance shown.
''' </summary>
Public Class Srodowisko
    Implements IDisposable

    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "jkvat-" & Guid.NewGuid.ToString("N"))
    Public Forma As Form1
    Private ReadOnly Wflow As Process

    Sub New(Dokumenty As IEnumerable(Of String), Optional Firmy() As String = Nothing)
        Directory.CreateDirectory(Folder)
        For Each Baza As String In If(Firmy, {"DEMO"})
            File.Copy("DEMO.xml", Path.Combine(Folder, Baza & ".xml"))
        Next
        Environment.SetEnvironmentVariable("OPTIMA_DANE", Folder)
        Dim Dane As String = Path.Combine(Folder, "wflow.json")
        File.WriteAllText(Dane, "{""clientId"":""klient"",""clientSecret"":""sekret"",""organisation"":""org"",""documents"":[" & String.Join(",", Dokumenty) & "]}")
        Dim Wolny As New TcpListener(IPAddress.Loopback, 0)
        Wolny.Start()
        Dim Port As Integer = CType(Wolny.LocalEndpoint, IPEndPoint).Port
        Wolny.Stop()
        Wflow = Process.Start(New ProcessStartInfo("mono", "WflowStub.exe " & Port & " " & Dane) With {.UseShellExecute = False, .RedirectStandardOutput = True, .StandardOutputEncoding = Text.Encoding.UTF8})
        Wflow.StandardOutput.ReadLine()
        For Each Para In New Dictionary(Of String, String) From {{"ClientID", "klient"}, {"ClientID_Secret", "sekret"}, {"Organizacja", "org"}, {"Adres_Token", "http://127.0.0.1:" & Port & "/connect/token"}, {"Adres_API", "http://127.0.0.1:" & Port & "/api/"},
                          {"Czy przepisywać formę płatnoći z Kontrahenta", "Nie"}, {"Ustaw domyślny kod JPK (np. MR_UZ) lub wpisz BRAK aby pominąć", "BRAK"}}
            Rejestr_Zapisz(Para.Key, Para.Value, False)
        Next
        Uruchom_Program()
    End Sub

    ''' <summary>A new default instance of Form1, shown as at the program's start.</summary>
    Public Sub Uruchom_Program()
        My.Forms.Form1 = Nothing
        Form_Status_Formatka = Nothing
        Forma = My.Forms.Form1
        Forma.Show()
    End Sub

    ''' <summary>An import from the window: the dates (December 2026 by default), then "Rozpocznij import".</summary>
    Public Sub Importuj(Optional Od As Date = #12/1/2026#, Optional Do_ As Date = #12/31/2026#)
        Forma.DTP_Od.Value = Od
        Forma.DTP_Do.Value = Do_
        Forma.Button_Zapisz.PerformClick()
    End Sub

    Public Function Status() As String
        Return String.Join(vbLf, Form_Status_Formatka.Lista.Items.Cast(Of ListViewItem).Select(Function(i) i.Text))
    End Function

    ''' <summary>The VAT records in the company's file.</summary>
    Public Function Zapisy(Optional Baza As String = "DEMO") As List(Of XElement)
        Return XDocument.Load(Path.Combine(Folder, Baza & ".xml")).Root.Element("RejestryVat").Elements("VAT").ToList
    End Function

    ''' <summary>The confirmations that the wFlow stand-in printed on its console; stops it.</summary>
    Public Function Potwierdzenia() As String()
        Wflow.Kill()
        Return Wflow.StandardOutput.ReadToEnd.Split({vbLf}, StringSplitOptions.RemoveEmptyEntries)
    End Function

    ''' <summary>A wFlow document (JSON) with one 23% rate line; Reszta adds or overrides fields.</summary>
    Public Shared Function Dokument(Id As String, NIP As String, Optional Reszta As String = "") As String
        Return "{""id"":""" & Id & """,""type"":{""kind"":""IncomingInvoice""},""invoiceType"":""TaxInvoice"",""flowStatus"":""SendToERPWaiting"",""number"":""FZ/" & Id & """,""issueDate"":""2026-12-02"",""partnerVAT"":""" & NIP & """,""partnerName"":""Kontrahent " & Id & """,""payment"":{""paymentMethod"":{""code"":""transfer""}},""vaTs"":[{""rate"":23,""type"":""Standard"",""base"":10.00,""tax"":2.30}]" & Reszta & "}"
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not Wflow.HasExited Then Wflow.Kill()
        My.Forms.Form1 = Nothing
        Directory.Delete(Folder, True)
    End Sub

End Class
