' The example host: does the editor's part for one page that holds a tab control, on the stand-in
' kernel of stubs/. It creates or opens the object, shows it and its settings panel, and saves and
' publishes the page. Nothing here stands in for the plug-in's own code.
'
'   LMTabCtlExample [new | open FILE] [save FILE] [publish PAGE.html] [--no-window]
Module Program
    Function Main(ByVal args As String()) As Integer
        Dim kernel As New CLMKernel
        Dim tabctl As OBJTabCtl = Nothing
        Dim verbs As List(Of String) = args.Where(Function(a) a <> "--no-window").ToList()
        If verbs.Count = 0 OrElse (verbs(0) <> "new" AndAlso verbs(0) <> "open") Then verbs.Insert(0, "new")
        Try
            Dim i As Integer = 0
            While i < verbs.Count
                Select Case verbs(i)
                    Case "new"
                        tabctl = Document.NewTabCtl(kernel)
                    Case "open"
                        i += 1
                        tabctl = Document.Open(kernel, verbs(i))
                    Case "save"
                        i += 1
                        Document.Save(tabctl, verbs(i))
                    Case "publish"
                        i += 1
                        Document.Publish(kernel, tabctl, verbs(i))
                    Case Else
                        Throw New ArgumentException("unknown verb " & verbs(i))
                End Select
                i += 1
            End While
        Catch ex As Exception When TypeOf ex Is ArgumentException OrElse TypeOf ex Is IOException OrElse TypeOf ex Is InvalidDataException
            Console.Error.WriteLine(ex.Message)
            Return 1
        End Try
        If Not args.Contains("--no-window") Then Application.Run(New PageWindow(kernel, tabctl))
        Return 0
    End Function
End Module
