' Stand-in for the maker's library JK_Bibliotekax_4: the base form of its programs, with the
' company list and "Opcje" on the top strip, the status on the bottom strip and the options panel.
Public Class Form_Pusta
    Inherits Form

    Public WithEvents SS_Gorny As New StatusStrip With {.Dock = DockStyle.Top, .Visible = False, .SizingGrip = False}
    Public WithEvents TSCB_Wielofirmowosc As New ToolStripComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList}
    Public WithEvents TSB_Opcje As New ToolStripButton("Opcje")
    Public WithEvents SS_Dolny As New StatusStrip With {.Visible = False}
    Public WithEvents TSL_Status As New ToolStripStatusLabel With {.Spring = True, .TextAlign = ContentAlignment.MiddleLeft}
    Public WithEvents _Form_Opcje As New Form_Opcje

    Public Sub New()
        SS_Gorny.Items.AddRange({TSCB_Wielofirmowosc, TSB_Opcje})
        SS_Dolny.Items.Add(TSL_Status)
        Controls.AddRange({_Form_Opcje, SS_Gorny, SS_Dolny})
    End Sub

    Private Sub TSB_Opcje_Click(sender As Object, e As EventArgs) Handles TSB_Opcje.Click
        _Form_Opcje.Pokaz()
    End Sub
End Class

''' <summary>
''' The additional parameters with their values, list-typed ones as a drop-down; "Zapisz" keeps
''' them for the user (JK_Rejestry), "Anuluj" drops the changes.
''' </summary>
Public Class Form_Opcje
    Inherits Panel

    Private ReadOnly Lista As New FlowLayoutPanel With {.Dock = DockStyle.Fill, .AutoScroll = True, .FlowDirection = FlowDirection.TopDown, .WrapContents = False}
    Public WithEvents Button_Zapisz As New Button With {.Text = "Zapisz", .Dock = DockStyle.Bottom}
    Private WithEvents Button_Anuluj As New Button With {.Text = "Anuluj", .Dock = DockStyle.Bottom}

    Public Sub New()
        Visible = False
        BorderStyle = BorderStyle.FixedSingle
        Controls.AddRange({Lista, Button_Zapisz, Button_Anuluj})
    End Sub

    Public Sub Pokaz()
        Lista.Controls.Clear()
        For Each p In MyApp_Par_Dodatkowe.Lista
            Lista.Controls.Add(New Label With {.Text = p.Grupa & ": " & p.Nazwa, .AutoSize = True, .MaximumSize = New Size(460, 0)})
            Dim edytor As Control = New TextBox
            If p.Typ = JK_Struktury.MyApp_Par_Dodatkowe_Class.Par_Dodatkowy.MyApp_Par_Dodatkowe_Enum_Typ_Elementow.List Then
                edytor = New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList}
                DirectCast(edytor, ComboBox).Items.AddRange(p.Elementy)
            End If
            edytor.Width = 300
            edytor.Tag = p.Nazwa
            edytor.Text = JK_Rejestry.Rejestr_Odczytaj(p.Nazwa)
            Lista.Controls.Add(edytor)
        Next
        Dock = DockStyle.Fill
        Visible = True
        BringToFront()
    End Sub

    Private Sub Button_Zapisz_Click(sender As Object, e As EventArgs) Handles Button_Zapisz.Click
        For Each c As Control In Lista.Controls
            If c.Tag IsNot Nothing Then JK_Rejestry.Rejestr_Zapisz(c.Tag, c.Text)
        Next
        Visible = False
    End Sub

    Private Sub Button_Anuluj_Click(sender As Object, e As EventArgs) Handles Button_Anuluj.Click
        Visible = False
    End Sub
End Class
