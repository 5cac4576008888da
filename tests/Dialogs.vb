' The tests share the working folder and the display, so they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Module Dialogs
    ' Answers the modal dialog that an action opens, as a person would: a timer finds the dialog,
    ' keeps its message (a message box's text, else its title) and presses its OK button.
    Function Answer(ByVal action As Action) As String
        Dim message As String = Nothing
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick,
            Sub()
                For Each dialog As Form In Application.OpenForms
                    If dialog.Modal Then
                        timer.Stop()
                        Dim text = dialog.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                        message = If(text Is Nothing, dialog.Text, CStr(text.GetValue(dialog)))
                        CType(dialog.AcceptButton, Button).PerformClick()
                        Exit For
                    End If
                Next
            End Sub
        timer.Start()
        action()
        timer.Dispose()
        Return message
    End Function

    ' A new empty folder for one test.
    Function NewFolder() As String
        Dim folder = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(folder)
        Return folder
    End Function
End Module
