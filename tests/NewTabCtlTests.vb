''' <summary>A new tab control, and how the editor draws it.</summary>
Public Class NewTabCtlTests
    ''' <summary>
    ''' The wrapper neither floats nor grows with its content, and it cannot take children itself.
    ''' Its pages hold the content.
    ''' </summary>
    <Test>
    Public Sub NewTabControlHasThreeLockedPagesAndShowsTheFirst()
        Dim kernel As New CLMKernel
        Dim tabctl As OBJTabCtl = NewTabCtl(kernel)
        Dim wrp As CLMObject = tabctl.m_objectwrp
        Assert.That(wrp.floating, Iz.EqualTo(0))
        Assert.That(wrp.display, Iz.EqualTo(1))
        Assert.That(wrp.autoheight, Iz.False)
        Assert.That(wrp.IsCanBeParent, Iz.False)
        ' The default font is 19-pixel Arial, stored as a negative height in the LOGFONT way.
        Assert.That(tabctl.m_logfont.lfHeight, Iz.EqualTo(-19))
        Assert.That(tabctl.m_logfont.lfFaceName, Iz.EqualTo("Arial"))

        Dim p As CLMObject() = Pages(tabctl)
        Assert.That(p.Select(Function(o) CType(o.managed, LMCanvas.OBJCanvas).m_Title), Iz.EqualTo({"Section 1", "Section 2", "Section 3"}))
        Assert.That(tabctl.tabs.Cast(Of CTab).Select(Function(t) t.title), Iz.EqualTo({"Section 1", "Section 2", "Section 3"}))
        ' Every page is locked and has a fully transparent background, so the control's own body
        ' drawing shows through.
        Assert.That(p.All(Function(o) o.Lock AndAlso CType(o.managed, LMCanvas.OBJCanvas).m_BackgroundColor1 = "ARGB:00FFFFFF"))
        ' Only the first page is visible in the editor, and it is also the kernel's active parent
        ' for new objects.
        Assert.That(p.Select(Function(o) o.IsEditVisible()), Iz.EqualTo({True, False, False}))
        Assert.That(kernel.ActiveParent, Iz.EqualTo(p(0).objectname))
        ' All pages share the body rectangle that Draw computes, so their position and size come
        ' from the drawing.
        Assert.That(p.All(Function(o) o.x = tabctl.m_BodyX AndAlso o.y = tabctl.m_BodyY AndAlso o.w = tabctl.m_BodyW AndAlso o.h = tabctl.m_BodyH))
        Assert.That(tabctl.m_BodyW, Iz.GreaterThan(400))
    End Sub
End Class

''' <summary>Draw and DrawThumbnail, the gradient styles, tab sizing and title alignment.</summary>
Public Class RenderingTests
    ''' <summary>
    ''' Clearing the cached bitmap first means Draw cannot reuse a picture made before the settings
    ''' were changed.
    ''' </summary>
    Private Shared Function Render(ByVal tabctl As OBJTabCtl) As Bitmap
        tabctl.m_bmptabctl = Nothing
        Dim bmp As New Bitmap(500, 400)
        Using g As Graphics = Graphics.FromImage(bmp)
            tabctl.Draw(g, 0, 0, 500, 400)
        End Using
        Return bmp
    End Function

    ''' <summary>
    ''' The bounds are inclusive. A pixel counts as red when R is above 180 and G and B are below
    ''' 100, which measures title text drawn in the red font colour.
    ''' </summary>
    Private Shared Function CountRed(ByVal bmp As Bitmap, ByVal x0 As Integer, ByVal x1 As Integer, ByVal y0 As Integer, ByVal y1 As Integer) As Integer
        Dim n As Integer = 0
        For x As Integer = x0 To x1
            For y As Integer = y0 To y1
                Dim c As Color = bmp.GetPixel(x, y)
                If c.R > 180 AndAlso c.G < 100 AndAlso c.B < 100 Then n += 1
            Next
        Next
        Return n
    End Function

    <Test>
    Public Sub DrawPaintsBodyShadowAndTitlesWithTheSelectedOneInBrackets()
        Dim kernel As New CLMKernel
        Dim tabctl As OBJTabCtl = NewTabCtl(kernel)
        tabctl.m_BodyGradientColor1 = "ARGB:FF336699"
        tabctl.m_BodyGradientColor2 = "ARGB:FF336699"
        tabctl.m_fontColor = "ARGB:FFFF0000"
        Dim bmp As Bitmap = Render(tabctl)

        ' Both gradient colours are the same, so the body's centre must be exactly that colour.
        Assert.That(bmp.GetPixel(tabctl.m_BodyX + tabctl.m_BodyW \ 2, tabctl.m_BodyY + tabctl.m_BodyH \ 2).ToArgb(), Iz.EqualTo(&HFF336699))
        ' The shadow falls right and down (elevation 14, light angle 135) past the body's edge.
        Dim shadow As Color = bmp.GetPixel(492, 392)
        Assert.That(shadow.A, Iz.InRange(1, 128))
        Assert.That(shadow.R + shadow.G + shadow.B, Iz.EqualTo(0))
        ' The bottom-left corner lies outside both the body and the right-and-down shadow, so it
        ' stays fully transparent.
        Assert.That(bmp.GetPixel(5, 395).A, Iz.EqualTo(0))

        Dim first As CTab = tabctl.tabs(0)
        ' The count covers the first tab's header cell, from row 1 down to the header height.
        Dim selectedRed As Integer = CountRed(bmp, first.butoffset, first.butoffset + first.butwidth - 1, 1, tabctl.m_HeaderHeight)
        Assert.That(selectedRed, Iz.GreaterThan(20))
        tabctl.selectTab(Pages(tabctl)(1).objectname)
        bmp = Render(tabctl)
        ' Selecting the second page removes the brackets from the first title. Its red count must
        ' fall by at least 5 but stay at 10 or more, because the text itself is still there.
        Assert.That(CountRed(bmp, first.butoffset, first.butoffset + first.butwidth - 1, 1, tabctl.m_HeaderHeight), Iz.InRange(10, selectedRed - 5))

        Dim thumb As New Bitmap(250, 200)
        Using g As Graphics = Graphics.FromImage(thumb)
            tabctl.DrawThumbnail(g, 250, 200)
        End Using
        ' The thumbnail is half size, and the point (125, 110) falls inside the half-size body.
        Assert.That(thumb.GetPixel(125, 110).ToArgb(), Iz.EqualTo(&HFF336699))
    End Sub

    <Test>
    Public Sub ShadowFollowsTheLightAngleAndElevation()
        Dim kernel As New CLMKernel
        Dim tabctl As OBJTabCtl = NewTabCtl(kernel)
        tabctl.m_LightAngle = 315
        Dim bmp As Bitmap = Render(tabctl)
        ' At 315 degrees the shadow falls up and to the left. The corner at (6, 6) is partly
        ' shadowed, the bottom-right is clear, and the body moves right to make room.
        Assert.That(bmp.GetPixel(6, 6).A, Iz.InRange(1, 128))
        Assert.That(bmp.GetPixel(499, 399).A, Iz.EqualTo(0))
        Assert.That(tabctl.m_BodyX, Iz.GreaterThan(9))

        tabctl.m_Elevation = 0
        bmp = Render(tabctl)
        Assert.That(bmp.GetPixel(499, 399).A, Iz.EqualTo(0))
        ' With zero elevation there is no shadow on either side, and the body starts at x 1.
        Assert.That(tabctl.m_BodyX, Iz.EqualTo(1))
    End Sub

    <Test>
    Public Sub BodyGradientStylesRunFromFirstToSecondColour()
        Dim kernel As New CLMKernel
        Dim tabctl As OBJTabCtl = NewTabCtl(kernel)
        tabctl.m_BodyGradientColor1 = "ARGB:FF0000FF"
        tabctl.m_BodyGradientColor2 = "ARGB:FFFF0000"
        ' Blue minus red at the body's corners and centre: positive is near the first colour.
        Dim blueness = Function(bmp As Bitmap, px As Double, py As Double) As Integer
                           ' px and py run from 0 to 1 across the body, 12 pixels inside its edges
                           ' so that border and roundness stay out of the samples.
                           Dim c As Color = bmp.GetPixel(CInt(tabctl.m_BodyX + 12 + px * (tabctl.m_BodyW - 24)), CInt(tabctl.m_BodyY + 12 + py * (tabctl.m_BodyH - 24)))
                           Return CInt(c.B) - c.R
                       End Function
        ' Top left, top right, bottom left, bottom right: B nearer the first colour, R the second.
        Dim expected = New Dictionary(Of Integer, String) From {{0, "BBBB"}, {1, "BRBR"}, {2, "BBRR"}, {3, "B..R"}, {4, ".RB."}}
        For Each style As Integer In expected.Keys
            tabctl.m_BodyGradientStyle = style
            Dim bmp As Bitmap = Render(tabctl)
            Dim corners As String = ""
            For Each pt As Integer() In {({0, 0}), ({1, 0}), ({0, 1}), ({1, 1})}
                Dim b As Integer = blueness(bmp, pt(0), pt(1))
                ' A margin of more than 60 either way is needed to call a corner near one colour.
                corners &= If(b > 60, "B", If(b < -60, "R", "."))
            Next
            StringAssert.IsMatch("^" & expected(style) & "$", corners, "style " & style)
        Next
        tabctl.m_BodyGradientStyle = 5
        Dim radial As Bitmap = Render(tabctl)
        ' Style 5 is radial. The centre is strongly the first colour, and a corner is at least 100
        ' nearer the second.
        Assert.That(blueness(radial, 0.5, 0.5), Iz.GreaterThan(200))
        Assert.That(blueness(radial, 0, 0), Iz.LessThan(blueness(radial, 0.5, 0.5) - 100))
    End Sub

    <Test>
    Public Sub TabWidthsFollowSizingAndTitlesFollowAlignment()
        Dim kernel As New CLMKernel
        Dim tabctl As OBJTabCtl = NewTabCtl(kernel)
        CType(tabctl.tabs(1), CTab).title = "A much longer second title"
        Dim t As CTab() = tabctl.tabs.Cast(Of CTab).ToArray()
        ' The tabs fill the width up to the shadow's elevation and the border. With the default
        ' elevation of 14, the last tab ends at 500 - 14 - border.
        Dim rightEdge As Integer = 500 - tabctl.m_Elevation - tabctl.m_BorderThickness

        tabctl.m_butSizing = 0
        tabctl.ReGenerate()
        ' With even sizing, tabs are equally wide however long their titles are.
        Assert.That(t(0).butwidth, Iz.EqualTo(t(1).butwidth))
        Assert.That(t(2).butoffset + t(2).butwidth, Iz.EqualTo(rightEdge))

        tabctl.m_butSizing = 1
        tabctl.ReGenerate()
        ' With relative sizing, widths differ by the titles' width difference to within a pixel,
        ' and neighbouring tabs are separated by the border thickness.
        Assert.That(t(1).butwidth - t(0).butwidth, Iz.EqualTo(t(1).titlemetrics.Width - t(0).titlemetrics.Width).Within(1))
        Assert.That(t(1).butoffset, Iz.EqualTo(t(0).butoffset + t(0).butwidth + tabctl.m_BorderThickness))
        Assert.That(t(2).butoffset + t(2).butwidth, Iz.EqualTo(rightEdge))

        ' The side inset equals the vertical margin. For example, a 30-pixel header and a 22-pixel
        ' title give (30 - 22) / 2 = 4.
        Dim inset As Integer = CInt((tabctl.m_HeaderHeight - t(0).titlemetrics.Height) / 2)
        tabctl.m_butAlign = 0
        tabctl.ReGenerate()
        Assert.That(t(0).titleoffsetx, Iz.EqualTo(inset))
        tabctl.m_butAlign = 2
        tabctl.ReGenerate()
        Assert.That(t(0).titleoffsetx, Iz.EqualTo(t(0).butwidth - inset - t(0).titlemetrics.Width))
        tabctl.m_butAlign = 1
        tabctl.ReGenerate()
        ' Centred titles have equal margins on both sides, to within a pixel of rounding.
        Assert.That(2 * t(0).titleoffsetx, Iz.EqualTo(t(0).butwidth - t(0).titlemetrics.Width).Within(1))
    End Sub
End Class
