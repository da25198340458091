Namespace My

    ''' <summary>
    ''' Start of the monitor: the Sub Main that MyType WindowsForms supplies runs this application
    ''' with frmMain as its main form.
    ''' </summary>
    Partial Friend Class MyApplication

        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.Volume_Elnovia_Server.frmMain
        End Sub

    End Class

End Namespace
