''' <summary>Copy, property bag, split image, and the editor's questions and panes.</summary>
Public Class EditorCallTests
    ''' <summary>
    ''' The source gets its three pages from the document's NewTabCtl, while the copy is made
    ''' without them, so any page the copy ends up with could only come from CopyFrom.
    ''' </summary>
    <Test>
    Public Sub CopyFromCopiesEverySettingAndTheTitlesButNoPages()
        Dim kernel As New CLMKernel
        Dim source As OBJTabCtl = NewTabCtl(kernel)
        Customise(source)
        Dim copy As OBJTabCtl = NewTabCtl(kernel, False)
        copy.CopyFrom(source)
        AssertSameSettings(copy, source)
        Assert.That(copy.m_objectwrp.ChildCount(), Iz.EqualTo(0))
        ' Five objects is what the two NewTabCtl calls leave in the kernel, so CopyFrom must not
        ' create pages or any other object of its own.
        Assert.That(kernel.Objects.Count, Iz.EqualTo(5))
    End Sub

    <Test>
    Public Sub PropertyBagSetsTheGivenColoursAndKeepsNullAndEmptyOnes()
        Dim kernel As New CLMKernel
        Dim tabctl As OBJTabCtl = NewTabCtl(kernel)
        Dim colours = Function() {tabctl.m_BodyGradientColor1, tabctl.m_BodyGradientColor2, tabctl.m_HeaderGradientColor1, tabctl.m_HeaderGradientColor2, tabctl.m_HoverGradientColor1, tabctl.m_HoverGradientColor2}
        ' Given colours replace the stored ones, and "NULL" or an empty string keeps the current
        ' value. For example, BodyColor2 "NULL" keeps GlobalColor1 and HeaderColor1 "" keeps
        ' GlobalColor2, while HoverColor2 is set to GlobalColor1.
        tabctl.ApplyPropertyBag("{""BodyColor1"":""ARGB:FF010203"",""BodyColor2"":""NULL"",""HeaderColor1"":"""",""HeaderColor2"":""NULL"",""HoverColor1"":""NULL"",""HoverColor2"":""GlobalColor1""}")
        Assert.That(colours(), Iz.EqualTo({"ARGB:FF010203", "GlobalColor1", "GlobalColor2", "GlobalColor2", "GlobalSelect", "GlobalColor1"}))

        ' A bag that lacks one of the six colours changes none.
        tabctl.ApplyPropertyBag("{""BodyColor1"":""ARGB:FF0A0B0C"",""BodyColor2"":""NULL"",""HeaderColor1"":""NULL"",""HeaderColor2"":""NULL"",""HoverColor1"":""NULL""}")
        ' BodyColor1 keeps the value from the first bag, because this bag has no HoverColor2.
        Assert.That(colours()(0), Iz.EqualTo("ARGB:FF010203"))
    End Sub

    <Test>
    Public Sub SplitImageSavesTopMiddleAndBottomStripsBesideTheFile()
        Dim folder As String = TempFolder()
        ' The page file sits in the new folder, and the strip files must land in that same folder;
        ' they are read back from there below.
        Dim kernel As New CLMKernel With {.CurrentHTMLName = Path.Combine(folder, "page.html")}
        Dim tabctl As OBJTabCtl = NewTabCtl(kernel)
        Dim filetop As String = Nothing, filemiddle As String = Nothing, filebottom As String = Nothing
        ' hbottom goes in as 20 and sets the bottom strip's height, while htop and hmiddle start
        ' at zero and come back from SplitImage.
        Dim htop, hmiddle As Integer, hbottom As Integer = 20
        tabctl.SplitImage(Path.Combine(folder, "strip.png"), 500, 400, filetop, htop, filemiddle, hmiddle, filebottom, hbottom)

        ' The names come back without a folder. Each one is the given file name with Top, Middle
        ' or Bottom added before the extension.
        Assert.That({filetop, filemiddle, filebottom}, Iz.EqualTo({"stripTop.png", "stripMiddle.png", "stripBottom.png"}))
        ' Top: twice the roundness, the shadow offset (10), one pixel and the header; middle: two rows
        ' taken the shadow offset below it; bottom: the last hbottom rows.
        Assert.That({htop, hmiddle}, Iz.EqualTo({2 * 5 + 10 + 1 + 30, 2}))
        ' Each strip's height, and a row of it with the row of the cached bitmap that it shows.
        Dim strips As New Dictionary(Of String, Integer()) From {{"stripTop.png", {51, 40, 40}}, {"stripMiddle.png", {2, 0, 61}}, {"stripBottom.png", {20, 10, 390}}}
        ' For the top strip, its row 40 is bitmap row 40. For the middle strip, row 0 is bitmap
        ' row 61, which is the top height 51 plus the shadow offset 10. For the bottom strip, row
        ' 10 is bitmap row 390, which is 400 - 20 + 10.
        For Each strip In strips
            Using bmp As New Bitmap(Path.Combine(folder, strip.Key))
                Assert.That({bmp.Width, bmp.Height}, Iz.EqualTo({500, strip.Value(0)}), strip.Key)
                ' Columns 0, 250 and 492 sample the left edge, the centre and the shadow side of
                ' the 500-pixel width.
                For Each x As Integer In {0, 250, 492}
                    Assert.That(bmp.GetPixel(x, strip.Value(1)), Iz.EqualTo(tabctl.m_bmptabctl.GetPixel(x, strip.Value(2))), strip.Key)
                Next
            End Using
        Next
        ' The folder is removed only when every assertion has passed.
        Directory.Delete(folder, True)
    End Sub

    ''' <summary>A pane of the editor's (options, actions, roll-over, position) that records its call.</summary>
    Public Class RecordingPane
        ''' <summary>
        ''' Each of the four Set… pane methods must set this to True.
        ''' </summary>
        Public Visible As Boolean
        Public Received As New List(Of Object)

        ''' <summary>
        ''' Init and InitTP both append their arguments, so the recorder works whichever of the two
        ''' a pane method calls.
        ''' </summary>
        Public Sub Init(ByVal ParamArray args As Object())
            Received.AddRange(args)
        End Sub

        Public Sub InitTP(ByVal ParamArray args As Object())
            Received.AddRange(args)
        End Sub
    End Class

    <Test>
    Public Sub EditorQuestionsAndPanes()
        Dim kernel As New CLMKernel
        Dim tabctl As OBJTabCtl = NewTabCtl(kernel)
        Dim wrp As CLMObject = tabctl.m_objectwrp
        ' A new tab control's wrapper is 500 by 400, the size the rendering and publishing tests
        ' rely on.
        Assert.That({wrp.w, wrp.h}, Iz.EqualTo({500, 400}))
        Assert.That({tabctl.GetPresetName(), tabctl.SetPageMarkerTag()}, Iz.EqualTo({"TabCtl", "TABCTL {"}))
        Assert.That(tabctl.GetTabLink(New RecordingPane), Iz.Null)
        Dim properties As TabCtlPropertyClass = tabctl.GetPropertyClass()
        Assert.That(properties.m_objectbase, Iz.SameAs(wrp))

        Dim p As CLMObject() = Pages(tabctl)
        ' GetCurrentCanvas returns the managed canvas of the selected page, starting with the
        ' first page and following selectTab.
        Assert.That(tabctl.GetCurrentCanvas(), Iz.SameAs(p(0).managed))
        tabctl.selectTab(p(2).objectname)
        Assert.That(tabctl.GetCurrentCanvas(), Iz.SameAs(p(2).managed))

        CType(tabctl.tabs(1), CTab).title = "Renamed"
        ' GetInfo copies each tab's title onto its page's canvas, so renaming a tab reaches the
        ' page only through this call.
        tabctl.GetInfo()
        Assert.That(CType(p(1).managed, LMCanvas.OBJCanvas).m_Title, Iz.EqualTo("Renamed"))

        wrp.Events.Add("OnTabChange", "A tab is chosen")
        Dim panes As New Dictionary(Of String, Action(Of Object)) From {
            {"options", AddressOf tabctl.SetTabOptions}, {"actions", AddressOf tabctl.SetTabActions},
            {"roll-over", AddressOf tabctl.SetTabRollOver}, {"position", AddressOf tabctl.SetTabPosition}}
        For Each pane In panes
            Dim recorder As New RecordingPane
            pane.Value.Invoke(recorder)
            Assert.That(recorder.Visible, pane.Key)
            ' Each pane gets the wrapper as its first argument.
            Assert.That(recorder.Received(0), Iz.SameAs(wrp), pane.Key)
        Next
        Dim actions As New RecordingPane
        tabctl.SetTabActions(actions)
        ' After the first four arguments, the actions pane gets the wrapper's event names and then
        ' their descriptions, each as a string array.
        Assert.That(actions.Received.Skip(4), Iz.EqualTo({New String() {"OnTabChange"}, New String() {"A tab is chosen"}}))
    End Sub
End Class
