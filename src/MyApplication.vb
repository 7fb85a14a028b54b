Namespace My

    Partial Friend Class MyApplication

        ''' <summary>
        ''' Called at startup, the QueryAnalytics form assigned here becomes the application's main
        ''' window.
        ''' </summary>
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = New QueryAnalytics
        End Sub

    End Class

End Namespace
