''' <summary>Publishing the page with the tab control, as the example host does it.</summary>
Public Class PublishTests
    ''' <summary>
    ''' Each test publishes into its own new folder, which TearDown deletes.
    ''' </summary>
    Private folder As String

    <SetUp>
    Public Sub NewFolder()
        folder = TempFolder()
    End Sub

    <TearDown>
    Public Sub RemoveFolder()
        If Directory.Exists(folder) Then Directory.Delete(folder, True)
    End Sub

    Private Function Publish(ByVal kernel As CLMKernel, ByVal tabctl As OBJTabCtl) As String
        Dim page As String = Path.Combine(folder, "page.html")
        Document.Publish(kernel, tabctl, page)
        Return File.ReadAllText(page)
    End Function

    ''' <summary>The page rectangle of the editor's rendering (export renders the hover strip last).</summary>
    Private Shared Function Body(ByVal tabctl As OBJTabCtl) As String
        Return "left:" & tabctl.m_BodyX & "px;top:" & tabctl.m_BodyY & "px;width:" & tabctl.m_BodyW & "px;height:" & tabctl.m_BodyH & "px;"
    End Function

    <Test>
    Public Sub PublishWritesImagesRulesPerTabPageRulesLayoutAndScript()
        Dim kernel As New CLMKernel
        Dim tabctl As OBJTabCtl = NewTabCtl(kernel)
        tabctl.m_fontColor = "ARGB:FFFF8000"
        Dim pageBox As String = Body(tabctl)
        Dim html As String = Publish(kernel, tabctl)

        ' Both image names come from the page file name and the lowercased object name.
        Assert.That(Directory.GetFiles(Path.Combine(folder, "images")).Select(Function(f) Path.GetFileName(f)), Iz.EquivalentTo({"page_lmtabctl1.png", "page_lmtabctl1_hover.png"}))
        ' The hover image is the header height plus 2 pixels, plus the 20 rows of the bottom
        ' strip.
        Assert.That(New Bitmap(Path.Combine(folder, "images", "page_lmtabctl1_hover.png")).Height, Iz.EqualTo(tabctl.m_HeaderHeight + 2 + 20))
        StringAssert.Contains("#LMTabCtl1 {position:absolute;left:20px;top:20px;width:500px;height:400px;overflow:hidden;display:block;z-index:1;padding:0px 0px 0px 0px;background:url('images/page_lmtabctl1.png');background-repeat:no-repeat;}", html)
        For i As Integer = 1 To 3
            Dim tab As CTab = tabctl.tabs(i - 1)
            ' Each tab's box is one pixel wider than its drawn button.
            StringAssert.Contains("#LMTabCtl1_tab" & i & " {overflow:hidden;position:absolute;left:" & tab.butoffset & "px;top:0px;width:" & (tab.butwidth + 1) & "px;height:32px;}", html)
            ' The negative offset shifts the hover image so that the slice under a tab is the part
            ' drawn for that tab.
            StringAssert.Contains(".LMTabCtl1_tab" & i & "_active {background:url('images/page_lmtabctl1_hover.png');background-repeat:no-repeat;background-position:-" & tab.butoffset & "px 0px;cursor:pointer;}", html)
            ' The -19 pixel font is 19 × 72 / 96 = 14.25 points, written as 14px. The colour is
            ' the ARGB value without its alpha.
            StringAssert.Contains("#LMTabCtl1_txt" & i & " {position:absolute;left:" & tab.titleoffsetx & "px;top:" & tab.titleoffsety & "px;font-weight:normal;font-family:Arial;font-size:14px;color:#FF8000;}", html)
            StringAssert.Contains("<div id='LMTabCtl1_tab" & i & "' canvas='LMCanvas" & i & "'><p id='LMTabCtl1_txt" & i & "'>Section " & i & "</p></div>", html)
        Next
        ' Only the first page is shown when the page loads, and the other pages start hidden.
        StringAssert.Contains("#LMCanvas1 {position:absolute;" & pageBox & "overflow:auto;display:block;", html)
        StringAssert.Contains("#LMCanvas2 {position:absolute;" & pageBox & "overflow:auto;display:none;", html)
        StringAssert.Contains("#LMCanvas3 {position:absolute;" & pageBox & "overflow:auto;display:none;", html)
        Assert.That(Pages(tabctl).Select(Function(p) p.IsInitialyVisible), Iz.EqualTo({True, False, False}))
        StringAssert.Contains("<div id='LMTabCtl1'>", html)
        StringAssert.Contains("LMObjects[objindex++] = LMTabCtl('LMTabCtl1', 3, 1);", html)
    End Sub

    <Test>
    Public Sub EachScrollingSettingGivesItsOverflowRule()
        Dim kernel As New CLMKernel
        Dim tabctl As OBJTabCtl = NewTabCtl(kernel)
        Dim rules As New Dictionary(Of String, String) From {
            {"yes", "overflow:visible;"}, {"no", "overflow:hidden;"}, {"autoh", "overflow-x:auto; overflow-y:hidden;"},
            {"autov", "overflow-x:hidden; overflow-y:auto;"}, {"autob", "overflow:auto;"}}
        Dim pageBox As String = Body(tabctl)
        For Each rule In rules
            tabctl.m_scrolling = rule.Key
            Dim html As String = Publish(kernel, tabctl)
            ' Only the overflow part of the second page's rule changes with the scrolling setting.
            ' The position and the display:none part stay the same.
            StringAssert.Contains("#LMCanvas2 {position:absolute;" & pageBox & "" & rule.Value & "display:none;", html, rule.Key)
        Next
    End Sub

    <Test>
    Public Sub ATabControlWithoutTabsPublishesNothing()
        Dim kernel As New CLMKernel
        Dim tabctl As OBJTabCtl = NewTabCtl(kernel, False)
        Dim html As String = Publish(kernel, tabctl)
        ' With no tabs, neither the control's rule, its markup nor its script call is written.
        Assert.That(html, Does.Not.Contain("LMTabCtl1 {").And.Not.Contain("</div>").And.Not.Contain("LMTabCtl("))
        ' No images folder is created either.
        Assert.That(Directory.Exists(Path.Combine(folder, "images")), Iz.False)
    End Sub
End Class
