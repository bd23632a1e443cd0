' Stand-in for the maker's library JK_Bibliotekax_4: the status window in which a run logs its
' steps, and the Esc that stops it. Only what the program calls.
Public Module Module_Form_Status
    Public Form_Status_Formatka As New Form_Status

    ''' <summary>Adds a line; "#C" red, "#Z" green, "#P" orange, "#S" blue (the prefix not shown); "|" breaks the line.</summary>
    Public Sub Form_Status_Dodaj_Opis(Opis As String)
        Form_Status_Formatka.Dodaj(Opis)
    End Sub

    Public Sub Form_Status_Dodaj_Opis_Debug(Opis As String)
        Trace.WriteLine(Opis)
    End Sub

    ''' <summary>True when Esc was pressed in the status window since the run began; Opis is then logged.</summary>
    Public Function Czy_Bylo_ESC(Opis As String) As Boolean
        Application.DoEvents()
        If Form_Status_Formatka.Bylo_ESC Then Form_Status_Dodaj_Opis("#C" & Opis)
        Return Form_Status_Formatka.Bylo_ESC
    End Function

    Public Sub _Bledy_Obsluga_Komunikatow_Catch(Opis As String, ex As Exception)
        Form_Status_Dodaj_Opis(Opis & ex.Message)
    End Sub
End Module

Public Class Form_Status
    Inherits Form

    Public ReadOnly ListView1 As New ListView With {.Dock = DockStyle.Fill, .View = View.Details, .HeaderStyle = ColumnHeaderStyle.None, .FullRowSelect = True}
    Friend Bylo_ESC As Boolean

    Public Sub New()
        Text = "Status"
        Size = New Size(700, 400)
        KeyPreview = True
        ListView1.Columns.Add("", 1600)
        Controls.Add(ListView1)
    End Sub

    ''' <summary>Begins a run: the list is cleared and the window shown.</summary>
    Public Sub Form_Status_Ukryj_Liste()
        ListView1.Items.Clear()
        Bylo_ESC = False
        Show()
        BringToFront()
    End Sub

    Friend Sub Dodaj(Opis As String)
        Dim kolor = Color.Black
        Select Case Strings.Left(Opis, 2)
            Case "#C" : kolor = Color.Red
            Case "#Z" : kolor = Color.Green
            Case "#P" : kolor = Color.DarkOrange
            Case "#S" : kolor = Color.Blue
        End Select
        If kolor <> Color.Black Then Opis = Opis.Substring(2)
        For Each linia In Opis.Split({"|", vbCrLf}, StringSplitOptions.None)
            ListView1.Items.Add(linia).ForeColor = kolor
        Next
        ListView1.Items(ListView1.Items.Count - 1).EnsureVisible()
        ListView1.Refresh()
    End Sub

    Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
        If e.KeyCode = Keys.Escape Then Bylo_ESC = True
        MyBase.OnKeyDown(e)
    End Sub

    ''' <summary>Closing only hides the window, which the next run shows again.</summary>
    Protected Overrides Sub OnFormClosing(e As FormClosingEventArgs)
        If e.CloseReason = CloseReason.UserClosing Then
            e.Cancel = True
            Hide()
        End If
        MyBase.OnFormClosing(e)
    End Sub
End Class
