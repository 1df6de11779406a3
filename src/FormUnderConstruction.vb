''' <summary>
''' Placeholder form offering only two actions: going back to FormProdottiTabella or quitting the
''' application. Each button's MouseEnter handler shows a hand cursor, a Popup style and a hover
''' label in TextBoxMSG, chosen by VarGlobali.language. The matching MouseLeave handler undoes all
''' three changes, so TextBoxMSG stays empty whenever no button is hovered.
''' </summary>
Public Class FormUnderConstruction

    ''' <summary>
    ''' Clearing TextBoxMSG here means no hover label shows until the mouse first enters a button.
    ''' </summary>
    Private Sub FormUnderConstruction_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        ' Inizializzazione
        TextBoxMSG.Text = ""
    End Sub

    Private Sub ButtonBACK_Click(sender As System.Object, e As System.EventArgs) Handles ButtonBACK.Click
        ' Premo tato indietro : torno alla finestra precedente
        FormProdottiTabella.Show()
        ' The product table form is shown before this form closes.
        Me.Close()
    End Sub

    Private Sub ButtonBACK_MouseEnter(sender As Object, e As System.EventArgs) Handles ButtonBACK.MouseEnter
        Cursor = Cursors.Hand
        ButtonBACK.FlatStyle = Windows.Forms.FlatStyle.Popup
        ' Any language code other than "ITA", including an empty one, gets the English label,
        ' exactly as "ENG" does.
        Select Case VarGlobali.language
            Case "ITA"
                TextBoxMSG.Text = "INDIETRO"
            Case "ENG"
                TextBoxMSG.Text = "BACK"
            Case Else
                TextBoxMSG.Text = "BACK"
        End Select
    End Sub

    Private Sub ButtonBACK_MouseLeave(sender As Object, e As System.EventArgs) Handles ButtonBACK.MouseLeave
        Cursor = Cursors.Default
        ButtonBACK.FlatStyle = Windows.Forms.FlatStyle.Flat
        TextBoxMSG.Text = ""
    End Sub

    Private Sub ButtonEXIT_Click(sender As System.Object, e As System.EventArgs) Handles ButtonEXIT.Click
        ' Premo tasto Exit : esco dall'applicazione
        Application.Exit()
    End Sub

    Private Sub ButtonEXIT_MouseEnter(sender As Object, e As System.EventArgs) Handles ButtonEXIT.MouseEnter
        Cursor = Cursors.Hand
        ButtonEXIT.FlatStyle = Windows.Forms.FlatStyle.Popup
        Select Case VarGlobali.language
            Case "ITA"
                TextBoxMSG.Text = "ESCI"
            Case "ENG"
                TextBoxMSG.Text = "EXIT"
            Case Else
                TextBoxMSG.Text = "EXIT"
        End Select
    End Sub

    ''' <summary>
    ''' This restores the Default cursor and the Flat style that MouseEnter changed, so any new
    ''' hover effect needs a matching reset here.
    ''' </summary>
    Private Sub ButtonEXIT_MouseLeave(sender As Object, e As System.EventArgs) Handles ButtonEXIT.MouseLeave
        Cursor = Cursors.Default
        TextBoxMSG.Text = ""
        ButtonEXIT.FlatStyle = Windows.Forms.FlatStyle.Flat
    End Sub

End Class
