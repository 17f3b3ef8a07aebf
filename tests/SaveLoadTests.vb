''' <summary>The object's record, and opening a record that lists page paths.</summary>
Public Class SaveLoadTests
    ''' <summary>
    ''' Serialises the control through its own Save into an in-memory stream and returns the record
    ''' as UTF-8 text, so tests can inspect or edit it line by line.
    ''' </summary>
    Private Shared Function Record(ByVal tabctl As OBJTabCtl) As String
        Dim stream As New MemoryStream
        Dim fio As New KernFileIO.KernFileIO(stream, True)
        Assert.That(tabctl.Save(fio))
        ' MemoryStream.ToArray still returns the written bytes after the stream is closed.
        fio.Close()
        Return Text.Encoding.UTF8.GetString(stream.ToArray())
    End Function

    ''' <summary>
    ''' Feeds a text record back through a reader built with the opposite flag from Record's writer,
    ''' returning Load's success flag.
    ''' </summary>
    Private Shared Function Load(ByVal tabctl As OBJTabCtl, ByVal record As String) As Boolean
        Dim fio As New KernFileIO.KernFileIO(New MemoryStream(System.Text.Encoding.UTF8.GetBytes(record)), False)
        Return tabctl.Load(fio)
    End Function

    <Test>
    Public Sub SaveAndLoadRoundTripEveryField()
        Dim kernel As New CLMKernel
        Dim saved As OBJTabCtl = NewTabCtl(kernel)
        Customise(saved)
        ' A fresh control receives the record, so every matching field must have come from the
        ' load and not from construction.
        Dim loaded As OBJTabCtl = NewTabCtl(kernel, False)
        Assert.That(Load(loaded, Record(saved)))

        AssertSameSettings(loaded, saved)
        Assert.That(loaded.m_BodyGradientStyle, Iz.EqualTo(2))
        ' The expected titles follow what Customise set on the saved control.
        Assert.That(loaded.tabs.Cast(Of CTab).Select(Function(t) t.title), Iz.EqualTo({"Section 1", " ", "Section 3"}))
        ' Each saved tab records "NULL" in place of a page path.
        Assert.That(loaded.m_ListLoadOlTab.Cast(Of String), Iz.EqualTo({"NULL", "NULL", "NULL"}))

        ' The editor restores the pages it saved; OnActivated builds none for "NULL" entries.
        Assert.That(loaded.OnActivated(), Iz.False)
        ' After activation no child pages exist, and the pending path list is emptied.
        Assert.That(loaded.m_objectwrp.ChildCount(), Iz.EqualTo(0))
        Assert.That(loaded.m_ListLoadOlTab.Count, Iz.EqualTo(0))
    End Sub

    <Test>
    Public Sub ACutOffRecordMakesLoadReturnFalse()
        Dim kernel As New CLMKernel
        Dim lines As String() = Record(NewTabCtl(kernel)).Split({Environment.NewLine}, StringSplitOptions.None)
        ' Cut off after the pages, before the sizing line.
        Dim cut As String = String.Join(Environment.NewLine, lines.Take(18))
        Assert.That(Load(NewTabCtl(kernel, False), cut), Iz.False)
    End Sub

    <Test>
    Public Sub SavedDocumentReopensWithItsPagesAndNoneBuilt()
        Dim folder As String = TempFolder()
        Dim file As String = Path.Combine(folder, "a.doc")
        Dim saved As OBJTabCtl = NewTabCtl(New CLMKernel)
        saved.m_HeaderHeight = 40
        Document.Save(saved, file)

        Dim kernel As New CLMKernel
        Dim opened As OBJTabCtl = Document.Open(kernel, file)
        Assert.That(opened.m_HeaderHeight, Iz.EqualTo(40))
        Assert.That(Pages(opened).Select(Function(p) CType(p.managed, LMCanvas.OBJCanvas).m_Title), Iz.EqualTo({"Section 1", "Section 2", "Section 3"}))
        Assert.That(Pages(opened).Select(Function(p) p.ChildCount()), Iz.EqualTo({0, 0, 0}))
        ' Three of the four kernel objects are the page canvases checked above.
        Assert.That(kernel.Objects.Count, Iz.EqualTo(4))
        Directory.Delete(folder, True)
    End Sub

    <Test>
    Public Sub RecordListingPagePathsBuildsACanvasAndAnIframePerTab()
        Dim kernel As New CLMKernel
        kernel.DocumentFolder = Path.Combine(Path.GetTempPath(), "site")
        Dim source As OBJTabCtl = NewTabCtl(kernel, False)
        source.tabs.Add(New CTab With {.title = "News"})
        source.tabs.Add(New CTab With {.title = "Local"})
        Dim paths As New Queue(Of String)({"https://example.org/news.html", "pages/local.html"})
        ' Each "NULL" line is replaced in order from the queue, so the first tab gets the URL and
        ' the second the relative path.
        Dim text As String = String.Join(Environment.NewLine, Record(source).Split({Environment.NewLine}, StringSplitOptions.None).Select(Function(l) If(l = "NULL", paths.Dequeue(), l)))

        Dim tabctl As OBJTabCtl = NewTabCtl(kernel, False)
        Assert.That(Load(tabctl, text))
        tabctl.OnActivated()

        Dim p As CLMObject() = Pages(tabctl)
        Assert.That(p.Select(Function(o) o.dllname), Iz.EqualTo({"LMCanvas", "LMCanvas"}))
        Assert.That(p.All(Function(o) o.Lock))
        Dim frames As CLMObject() = p.Select(Function(o) o.Children.Single()).ToArray()
        ' An absolute URL is kept as written, while "pages/local.html" is joined onto the kernel's
        ' DocumentFolder.
        Assert.That(frames.Select(Function(f) CType(f.managed, LMIFrame.OBJIFrame).m_src), Iz.EqualTo({"https://example.org/news.html", Path.Combine(kernel.DocumentFolder, "pages", "local.html")}))
        For i As Integer = 0 To 1
            ' Each frame sits at the page origin and takes the page's full width and height.
            Assert.That({frames(i).x, frames(i).y, frames(i).w, frames(i).h}, Iz.EqualTo({0, 0, p(i).w, p(i).h}))
        Next
        Assert.That(p(0).w, Iz.EqualTo(tabctl.m_BodyW))
        ' The control's current canvas is the first page.
        Assert.That(tabctl.GetCurrentCanvas(), Iz.SameAs(p(0).managed))
        ' Selected: the first page shown, the others hidden.
        Assert.That(p.Select(Function(o) o.IsEditVisible()), Iz.EqualTo({True, False}))
        Assert.That(tabctl.m_ListLoadOlTab.Count, Iz.EqualTo(0))
    End Sub
End Class
