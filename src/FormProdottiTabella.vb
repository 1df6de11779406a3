Public Class FormProdottiTabella

    Private Sub ButtonFLEX_Click(sender As System.Object, e As System.EventArgs) Handles ButtonFLEX.Click
        ' La pagina di collaudo del FLEX non è ancora disponibile
        Me.Hide()
        FormUnderConstruction.Show()
    End Sub

End Class
