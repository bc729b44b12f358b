Imports System.Text.RegularExpressions

''' <summary>
''' The status window lists the program's messages. A leading code picks a message's colour and is not
''' shown (#C red, #Z green, #P orange, #S navy). "|" starts a new line.
''' </summary>
Public Module Module_Form_Status

    Public Form_Status_Formatka As Form_Status

    Private ReadOnly Kolory As New Dictionary(Of Char, Color) From {{"C"c, Color.Red}, {"Z"c, Color.Green}, {"P"c, Color.DarkOrange}, {"S"c, Color.Navy}}

    ''' <summary>
    ''' Shows the status window and adds a message to it. The program always passes False, "", False,
    ''' False in the other arguments, and the window does not use them.
    ''' </summary>
    Public Sub Form_Status_Dodaj_Opis(Opis As String, Opcja_1 As Boolean, Opcja_2 As String, Opcja_3 As Boolean, Opcja_4 As Boolean)
        If Form_Status_Formatka Is Nothing OrElse Form_Status_Formatka.IsDisposed Then Form_Status_Formatka = New Form_Status
        Dim Kolor As Color = Color.Black
        If Opis.StartsWith("#") AndAlso Opis.Length > 1 AndAlso Kolory.ContainsKey(Opis(1)) Then
            Kolor = Kolory(Opis(1))
            Opis = Opis.Substring(2)
        End If
        For Each Linia As String In Opis.Split({"|", vbCrLf, vbLf}, StringSplitOptions.None)
            Form_Status_Formatka.Lista.Items.Add(Linia).ForeColor = Kolor
        Next
        Form_Status_Formatka.Show()
        Form_Status_Formatka.Lista.Items(Form_Status_Formatka.Lista.Items.Count - 1).EnsureVisible()
    End Sub

    Public Sub Form_Status_Dodaj_Opis_Debug(Opis As String, Opcja_1 As Boolean, Opcja_2 As String, Opcja_3 As Boolean)
        Form_Status_Dodaj_Opis(Opis, Opcja_1, Opcja_2, Opcja_3, False)
    End Sub

    Public Sub Form_Status_Kasuj_Poprzedne_Statusy()
        If Form_Status_Formatka IsNot Nothing Then Form_Status_Formatka.Lista.Items.Clear()
    End Sub

    ''' <summary>Reports an exception: the text with the exception's message, in the colour that the background gives.</summary>
    Public Sub _Bledy_Obsluga_Komunikatow_Catch(Opis As String, ex As Exception, Tlo As JK_Funkcje_Graficzne._Tlo, Ikona As JK_Funkcje_Graficzne._Ikona)
        Form_Status_Dodaj_Opis(If(Tlo = JK_Funkcje_Graficzne._Tlo.Czerwony, "#C", "") & Regex.Replace(Opis, "^#[CZPS]", "") & " " & ex.Message, False, "", False, False)
    End Sub

End Module

Public Class Form_Status
    Inherits Form

    Public Lista As New ListView With {.View = View.Details, .Dock = DockStyle.Fill, .HeaderStyle = ColumnHeaderStyle.None, .FullRowSelect = True}

    Sub New()
        Text = "Status"
        Size = New Size(640, 400)
        Lista.Columns.Add("", 1200)
        Controls.Add(Lista)
    End Sub
End Class
