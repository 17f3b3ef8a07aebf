''' <summary>The settings panel, as the editor shows it with ShowTabElement.</summary>
Public Class PanelTests
    ''' <summary>
    ''' Both fields are rebuilt before each test by NewEditor.
    ''' </summary>
    Private kernel As CLMKernel
    Private tabctl As OBJTabCtl

    <SetUp>
    Public Sub NewEditor()
        ' A new editor session: no settings panel made yet.
        KernelManageObject.CLMManageObject.m_tabelems.Clear()
        ' m_tabelems is shared across tests and caches the settings panel. Clearing it makes
        ' ShowPanel build a new panel instead of reusing one from an earlier test.
        kernel = New CLMKernel
        tabctl = NewTabCtl(kernel)
    End Sub

    ''' <summary>
    ''' The bitmap is copied as 32-bit ARGB values so that two renderings can be compared by content
    ''' rather than by object.
    ''' </summary>
    Private Shared Function Pixels(ByVal bmp As Bitmap) As Integer()
        Dim data As Imaging.BitmapData = bmp.LockBits(New Rectangle(0, 0, bmp.Width, bmp.Height), Imaging.ImageLockMode.ReadOnly, Imaging.PixelFormat.Format32bppArgb)
        Dim values(bmp.Width * bmp.Height - 1) As Integer
        Runtime.InteropServices.Marshal.Copy(data.Scan0, values, 0, values.Length)
        bmp.UnlockBits(data)
        Return values
    End Function

    <Test>
    Public Sub PanelShowsEveryStoredValueAndIsResetForTheNextObject()
        Dim other As OBJTabCtl = NewTabCtl(kernel)
        Customise(other)
        Dim panel As TabTabCtl = ShowPanel(tabctl)
        ' Both controls are shown in one panel instance. It then has to display the customised
        ' control's values and none left over from the first control.
        Assert.That(ShowPanel(other), Iz.SameAs(panel))

        Dim texts = {"txtCornerRoundness", "txtBorderThickness", "txtLightAngle", "txtElevation", "txtShadowBlur", "txtHeaderHeight", "cboFontSize"}
        ' The font size box shows points. Customise's lfHeight of -16 pixels is 16 × 72 / 96 = 12
        ' points.
        Assert.That(texts.Select(Function(n) panel.Controls.Find(n, True)(0).Text), Iz.EqualTo({"7", "2", "45", "8", "3", "26", "12"}))
        Dim combos = {"cbBodyGradientStyle", "cbHeaderGradientStyle", "cbHoverGradientStyle", "ComboSrolling"}
        Assert.That(combos.Select(Function(n) Field(Of ComboBox)(panel, n).SelectedIndex), Iz.EqualTo({2, 1, 5, 2}))
        Dim colours = {"UcLibBorderColor", "UcLibShadowColor", "UcLibBodyGradientColor1", "UcLibBodyGradientColor2", "UcLibHeaderGradientColor1", "UcLibHeaderGradientColor2", "UcLibHoverGradientColor1", "UcLibHoverGradientColor2", "UCLibFontColor"}
        Assert.That(colours.Select(Function(n) Field(Of LMWebCreatorKernelRes11.UCLibColorCombo)(panel, n).Couleur),
                    Iz.EqualTo({"ARGB:FF112233", "ARGB:40102030", "ARGB:FF0000FF", "GlobalColor2", "ARGB:FF00FF00", "GlobalSelect", "ARGB:FFFF0000", "GlobalColor1", "ARGB:FF808080"}))
        Dim checks = {"radAlignLeft", "radAlignCenter", "radAlignRight", "radEven", "radRelative"}
        ' butAlign 2 checks the right-align button, and butSizing 0 checks radEven.
        Assert.That(checks.Select(Function(n) Field(Of RadioButton)(panel, n).Checked), Iz.EqualTo({False, False, True, True, False}))
        Dim boxes = {"chkBold", "chkItalic", "chkUnderline"}
        ' Customise sets strike-out, not underline, so the underline box stays clear.
        Assert.That(boxes.Select(Function(n) Field(Of CheckBox)(panel, n).Checked), Iz.EqualTo({True, True, False}))
        Assert.That(Field(Of ListBox)(panel, "ListBox1").Items.Count, Iz.EqualTo(3))
    End Sub

    <Test>
    Public Sub EachEditStoresTheValuePushesUndoAndRefreshesThePreview()
        Dim panel As TabTabCtl = ShowPanel(tabctl)
        Dim notified As Integer = 0
        ' Changed fires with a name, and the handler only counts how often it fires.
        AddHandler kernel.Changed, Sub(name) notified += 1
        Dim edits As New Dictionary(Of String, Func(Of Boolean)) From {
            {"text field", Function()
                               Dim box As TextBox = Field(Of TextBox)(panel, "txtHeaderHeight")
                               box.Text = "44"
                               Key(box, Keys.Enter)
                               Return tabctl.m_HeaderHeight = 44
                           End Function},
            {"combo", Function()
                          Field(Of ComboBox)(panel, "cbBodyGradientStyle").SelectedIndex = 3
                          Return tabctl.m_BodyGradientStyle = 3
                      End Function},
            {"radio button", Function()
                                 Field(Of RadioButton)(panel, "radAlignLeft").Checked = True
                                 Return tabctl.m_butAlign = 0
                             End Function},
            {"check box", Function()
                              Field(Of CheckBox)(panel, "chkBold").Checked = True
                              Return tabctl.m_logfont.lfWeight = 700
                          End Function},
            {"font size", Function()
                              ' 24 points is 24 × 96 / 72 = 32 pixels, stored as -32.
                              Field(Of ComboBox)(panel, "cboFontSize").SelectedItem = "24"
                              Return tabctl.m_logfont.lfHeight = -32
                          End Function},
            {"colour", Function()
                           Field(Of Control)(panel, "UcLibBodyGradientColor1").Controls.OfType(Of ComboBox).Single().SelectedItem = "GlobalSelect"
                           Return tabctl.m_BodyGradientColor1 = "GlobalSelect"
                       End Function}}
        ' The edits build on each other in the dictionary's order. Each one is measured against
        ' the state left by the one before, so each must store its value, push exactly one undo,
        ' raise Changed, and change the cached picture.
        For Each edit In edits
            Dim before As Integer() = Pixels(tabctl.m_bmptabctl)
            Dim pushes As Integer = kernel.UndoPushes
            notified = 0
            Assert.That(edit.Value(), edit.Key & " stores its value")
            Assert.That(kernel.UndoPushes, Iz.EqualTo(pushes + 1), edit.Key & " pushes undo")
            Assert.That(notified, Iz.GreaterThan(0), edit.Key & " notifies the editor")
            Assert.That(Pixels(tabctl.m_bmptabctl), Iz.Not.EqualTo(before), edit.Key & " refreshes the bitmap")
        Next
    End Sub

    <Test>
    Public Sub EscapeRestoresATextBoxAndTextThatIsNoNumberChangesNothing()
        Dim panel As TabTabCtl = ShowPanel(tabctl)
        Dim box As TextBox = Field(Of TextBox)(panel, "txtElevation")
        Dim bitmap As Bitmap = tabctl.m_bmptabctl
        box.Text = "deep"
        Key(box, Keys.Enter)
        Raise(box, "OnLostFocus", EventArgs.Empty)
        Assert.That(tabctl.m_Elevation, Iz.EqualTo(14))
        Assert.That(kernel.UndoPushes, Iz.EqualTo(0))
        Assert.That(tabctl.m_bmptabctl, Iz.SameAs(bitmap))
        Key(box, Keys.Escape)
        Assert.That(box.Text, Iz.EqualTo("14"))
    End Sub
End Class

''' <summary>The pages list of the panel keeps tabs, child pages and list rows paired.</summary>
Public Class PagesPanelTests
    Private kernel As CLMKernel
    Private tabctl As OBJTabCtl
    Private panel As TabTabCtl
    Private list As ListBox

    <SetUp>
    Public Sub NewEditor()
        ' The shared panel cache is emptied first, so each test gets a new panel and a list with
        ' only this control's pages.
        KernelManageObject.CLMManageObject.m_tabelems.Clear()
        kernel = New CLMKernel
        tabctl = NewTabCtl(kernel)
        panel = ShowPanel(tabctl)
        list = Field(Of ListBox)(panel, "ListBox1")
    End Sub

    ''' <summary>Asserts the pairing and returns the titles in page order.</summary>
    Private Function PairedTitles() As String()
        Dim p As CLMObject() = Pages(tabctl)
        Dim titles As String() = tabctl.tabs.Cast(Of CTab).Select(Function(t) t.title).ToArray()
        Assert.That(p.Length, Iz.EqualTo(titles.Length))
        Assert.That(list.Items.Cast(Of String), Iz.EqualTo(p.Select(Function(o, i) o.objectname & "  -  " & titles(i))))
        Assert.That(p.Select(Function(o) CType(o.managed, LMCanvas.OBJCanvas).m_Title), Iz.EqualTo(titles))
        Assert.That(p.All(Function(o) kernel.Objects.Contains(o)))
        Return titles
    End Function

    ''' <summary>
    ''' Array.FindIndex gives -1 when no page is visible.
    ''' </summary>
    Private Function VisiblePage() As Integer
        Return Array.FindIndex(Pages(tabctl), Function(o) o.IsEditVisible())
    End Function

    <Test>
    Public Sub AddAndRemoveKeepTabsPagesAndListPaired()
        ' Adding appends a locked page titled "Section" after the existing pages.
        Click(panel, "butAdd")
        Assert.That(PairedTitles(), Iz.EqualTo({"Section 1", "Section 2", "Section 3", "Section"}))
        Assert.That(Pages(tabctl)(3).Lock)

        list.SelectedIndex = 1
        Dim removed As CLMObject = Pages(tabctl)(1)
        ' The removed page also leaves the kernel. The selection stays at index 1, which now shows
        ' the page that was third.
        Click(panel, "butRemove")
        Assert.That(PairedTitles(), Iz.EqualTo({"Section 1", "Section 3", "Section"}))
        Assert.That(kernel.Objects, Has.No.Member(removed))
        Assert.That(VisiblePage(), Iz.EqualTo(1))
        Assert.That(list.SelectedIndex, Iz.EqualTo(1))

        ' Removing the last page selects the one before it.
        list.SelectedIndex = 2
        Click(panel, "butRemove")
        Assert.That(PairedTitles(), Iz.EqualTo({"Section 1", "Section 3"}))
        Assert.That(VisiblePage(), Iz.EqualTo(1))
    End Sub

    <Test>
    Public Sub UpAndDownMoveTheSelectedTabWithItsPage()
        list.SelectedIndex = 1
        Dim moved As CLMObject = Pages(tabctl)(1)
        ' Moving up takes the page object along with its tab. The selection follows it to index 0,
        ' and a second move up at the top changes nothing.
        Click(panel, "butUp")
        Assert.That(PairedTitles(), Iz.EqualTo({"Section 2", "Section 1", "Section 3"}))
        Assert.That(Pages(tabctl)(0), Iz.SameAs(moved))
        Assert.That(list.SelectedIndex, Iz.EqualTo(0))
        Click(panel, "butUp")
        Assert.That(PairedTitles(), Iz.EqualTo({"Section 2", "Section 1", "Section 3"}))

        ' Two moves down take the selected page from index 0 to 2, and a further move down at the
        ' bottom changes nothing.
        Click(panel, "butDown")
        Click(panel, "butDown")
        Assert.That(PairedTitles(), Iz.EqualTo({"Section 1", "Section 3", "Section 2"}))
        Assert.That(Pages(tabctl)(2), Iz.SameAs(moved))
        Click(panel, "butDown")
        Assert.That(PairedTitles(), Iz.EqualTo({"Section 1", "Section 3", "Section 2"}))
    End Sub

    <Test>
    Public Sub SelectingAPageShowsItAndItsTitleBoxRenamesIt()
        list.SelectedIndex = 2
        ' Selecting a row makes its page the only visible one and the active parent, and puts its
        ' title in txtTitle.
        Assert.That(Pages(tabctl).Select(Function(o) o.IsEditVisible()), Iz.EqualTo({False, False, True}))
        Assert.That(kernel.ActiveParent, Iz.EqualTo(Pages(tabctl)(2).objectname))
        Dim title As TextBox = Field(Of TextBox)(panel, "txtTitle")
        Assert.That(title.Text, Iz.EqualTo("Section 3"))

        title.Text = "Contact"
        ' Losing focus commits the title to the tab, the page's canvas and the list row together.
        Raise(title, "OnLostFocus", EventArgs.Empty)
        Assert.That(PairedTitles(), Iz.EqualTo({"Section 1", "Section 2", "Contact"}))

        title.Text = "Typing"
        ' Escape brings back the last committed title, not the default one.
        Key(title, Keys.Escape)
        Assert.That(title.Text, Iz.EqualTo("Contact"))
    End Sub
End Class
