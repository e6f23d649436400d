''' <summary>
''' Answers the windows (message boxes, dialogs) that an action opens over the main window: a timer
''' ticks inside their loop and clicks the button whose Text is answer, or closes the window.
''' Returns the captions of the windows answered.
''' </summary>
Friend Module Boxes

    Function Answering(ByVal answer As String, ByVal act As Action) As List(Of String)
        Dim answered As New List(Of String)
        Dim t As New Timer With {.Interval = 300}
        AddHandler t.Tick, Sub()
                               For Each f As Form In Application.OpenForms.Cast(Of Form).Where(Function(x) Not TypeOf x Is frmMain).ToArray()
                                   answered.Add(f.Text)
                                   Dim b As Button = f.Controls.OfType(Of Button).FirstOrDefault(Function(x) x.Text = answer)
                                   If b IsNot Nothing Then b.PerformClick() Else f.Close()
                               Next
                           End Sub
        t.Start()
        Try
            act()
        Finally
            t.Stop()
        End Try
        Return answered
    End Function

End Module
