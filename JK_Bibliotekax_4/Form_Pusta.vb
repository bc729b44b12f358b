''' <summary>
''' The base form of the programs: a top strip that opens the parameters window, and a status strip at the bottom.
''' </summary>
Public Class Form_Pusta
    Inherits Form

    ''' <summary>
    ''' The top strip holds the two link labels; the status strip below is left at the default
    ''' StatusStrip dock, which is the bottom edge.
    ''' </summary>
    Public WithEvents SS_Gorny As New StatusStrip With {.Dock = DockStyle.Top}
    Public WithEvents SS_Dolny As New StatusStrip
    Public WithEvents TSSL_Opcje As New ToolStripStatusLabel("Parametry") With {.IsLink = True}
    Public WithEvents TSSL_Maximize As New ToolStripStatusLabel("Maksymalizuj") With {.IsLink = True}
    ''' <summary>
    ''' Spring lets this label take all the width the bottom strip has left, so long status texts
    ''' fit.
    ''' </summary>
    Public WithEvents TSL_Status As New ToolStripStatusLabel With {.Spring = True}
    ''' <summary>
    ''' One parameters window is created with the form and reused. A form shown with ShowDialog is
    ''' hidden, not disposed, when it closes, so it can be shown again.
    ''' </summary>
    Public WithEvents _Form_Opcje As New Form_Opcje

    Sub New()
        SS_Gorny.Items.AddRange({TSSL_Opcje, TSSL_Maximize})
        SS_Dolny.Items.Add(TSL_Status)
        Controls.AddRange({SS_Gorny, SS_Dolny})
    End Sub

    Private Sub TSSL_Opcje_Click(sender As Object, e As EventArgs) Handles TSSL_Opcje.Click
        ' Modal, with this form as owner. Each time the window is shown, its OnVisibleChanged
        ' reloads the grid from the registry.
        _Form_Opcje.ShowDialog(Me)
    End Sub

    Private Sub TSSL_Maximize_Click(sender As Object, e As EventArgs) Handles TSSL_Maximize.Click
        WindowState = If(WindowState = FormWindowState.Maximized, FormWindowState.Normal, FormWindowState.Maximized)
    End Sub
End Class

''' <summary>
''' The parameters window lists each parameter registered in MyApp_Par_Dodatkowe with its current
''' value, by group. A changed value is stored in the registry at once.
''' </summary>
Public Class Form_Opcje
    Inherits Form

    Public WithEvents DGV As New DataGridView With {.Dock = DockStyle.Fill, .AllowUserToAddRows = False, .RowHeadersVisible = False, .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill}
    ''' <summary>
    ''' True while the grid is being refilled, so that DGV_CellValueChanged does not write the
    ''' values just read back to the registry.
    ''' </summary>
    Private Wypelnianie As Boolean

    Sub New()
        Text = "Parametry"
        StartPosition = FormStartPosition.Manual
        Size = New Size(760, 300)
        DGV.Columns.Add("Grupa", "Grupa")
        DGV.Columns.Add("Parametr", "Parametr")
        DGV.Columns.Add("Wartosc", "Wartość")
        DGV.Columns(0).ReadOnly = True
        DGV.Columns(0).FillWeight = 25
        DGV.Columns(1).ReadOnly = True
        Controls.Add(DGV)
    End Sub

    Protected Overrides Sub OnVisibleChanged(e As EventArgs)
        MyBase.OnVisibleChanged(e)
        ' The grid is refilled only when the window is shown, so hiding it does not clear or
        ' reload it.
        If Not Visible Then Exit Sub
        Wypelnianie = True
        DGV.Rows.Clear()
        ' OrderBy is stable, so parameters within one group keep the order in which AddNew
        ' registered them.
        For Each P As Parametr In MyApp_Par_Dodatkowe.Lista.OrderBy(Function(x) x.Grupa)
            Dim Wartosc As Object = Rejestr_Odczytaj(P.Nazwa, False)
            Dim i As Integer = DGV.Rows.Add(P.Grupa, P.Nazwa, Wartosc)
            ' A parameter with a list of choices gets a combo cell in place of the text cell.
            ' Other parameters stay free text.
            If P.Wartosci IsNot Nothing Then DGV(2, i) = New DataGridViewComboBoxCell With {.DataSource = P.Wartosci, .Value = Wartosc}
            DGV(2, i).ToolTipText = P.Opis
        Next
        Wypelnianie = False
    End Sub

    Private Sub DGV_CurrentCellDirtyStateChanged(sender As Object, e As EventArgs) Handles DGV.CurrentCellDirtyStateChanged
        ' A combo choice is committed right away, so CellValueChanged fires as soon as an item is
        ' picked and not only when the cell loses focus.
        If TypeOf DGV.CurrentCell Is DataGridViewComboBoxCell Then DGV.CommitEdit(DataGridViewDataErrorContexts.Commit)
    End Sub

    Private Sub DGV_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs) Handles DGV.CellValueChanged
        ' Only edits in the value column are stored, under the name in column 1. Rejestr_Zapisz
        ' appends "" to the value, so a cleared cell is stored as an empty string.
        If Not Wypelnianie And e.RowIndex >= 0 And e.ColumnIndex = 2 Then Rejestr_Zapisz(DGV(1, e.RowIndex).Value, DGV(2, e.RowIndex).Value, False)
    End Sub
End Class
