Namespace My

    Partial Friend Class MyApplication

        ''' <summary>
        ''' Form1 is the form the application shows at startup, as the tests do themselves.
        ''' </summary>
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.mifare_one_demo.Form1
        End Sub

    End Class

End Namespace
