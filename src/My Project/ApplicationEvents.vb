Namespace My

    Partial Friend Class MyApplication

        ' An error that a handler does not catch, such as the licence refusal of the .xlsx and .pdf
        ' exports, is shown and the program goes on, as Windows Forms does by default; Mono would
        ' end the program instead.
        Private Sub MyApplication_UnhandledException(sender As Object, e As Microsoft.VisualBasic.ApplicationServices.UnhandledExceptionEventArgs) Handles Me.UnhandledException
            e.ExitApplication = False
            MsgBox(e.Exception.Message, MsgBoxStyle.Critical)
        End Sub
    End Class
End Namespace
