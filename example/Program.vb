' Example host: a Form holding one sybevel and nothing else. The form gives the control
' focus when it is shown, and entering the control starts the sweep.
Module Program
    Sub Main()
        Dim frm As New Form()
        frm.Text = "sybevel"
        frm.Controls.Add(New sybevel.sybevel())
        Application.Run(frm)
    End Sub
End Module
