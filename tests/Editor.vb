''' <summary>The editor's part in the tests: the example host's kernel and document code.</summary>
Module Editor
    Public Function NewTabCtl(ByVal kernel As CLMKernel, Optional ByVal addTabs As Boolean = True) As OBJTabCtl
        If addTabs Then Return Document.NewTabCtl(kernel)
        Return Managed(kernel, kernel.AddObjectNoDlgDim0("LMTabCtl"))
    End Function

    ''' <summary>Sets every setting of the tab control away from its default.</summary>
    Public Sub Customise(ByVal tabctl As OBJTabCtl)
        With tabctl
            .m_ShapeRoundness = 7 : .m_BorderThickness = 2 : .m_LightAngle = 45 : .m_Elevation = 8 : .m_ShadowBlur = 3 : .m_HeaderHeight = 26
            .m_BorderColor = "ARGB:FF112233" : .m_ShadowColor = "ARGB:40102030"
            .m_BodyGradientStyle = 2 : .m_BodyGradientColor1 = "ARGB:FF0000FF" : .m_BodyGradientColor2 = "GlobalColor2"
            .m_HeaderGradientStyle = 1 : .m_HeaderGradientColor1 = "ARGB:FF00FF00" : .m_HeaderGradientColor2 = "GlobalSelect"
            .m_HoverGradientStyle = 5 : .m_HoverGradientColor1 = "ARGB:FFFF0000" : .m_HoverGradientColor2 = "GlobalColor1"
            .m_butAlign = 2 : .m_butSizing = 0 : .m_scrolling = "autoh" : .m_fontColor = "ARGB:FF808080"
            .m_logfont.lfHeight = -16 : .m_logfont.lfWeight = 700 : .m_logfont.lfItalic = 1 : .m_logfont.lfStrikeOut = 1
            .m_logfont.lfCharSet = 0 : .m_logfont.lfQuality = 2 : .m_logfont.lfFaceName = "DejaVu Sans Mono"
            CType(.tabs(1), CTab).title = ""
        End With
    End Sub

    ''' <summary>Every setting (the m_ numbers and strings, the font) and the titles are the same.</summary>
    Public Sub AssertSameSettings(ByVal actual As OBJTabCtl, ByVal expected As OBJTabCtl)
        For Each f As Reflection.FieldInfo In GetType(OBJTabCtl).GetFields().Where(Function(fi) fi.Name.StartsWith("m_") AndAlso (fi.FieldType Is GetType(String) OrElse fi.FieldType Is GetType(Integer)) AndAlso Not {"m_BodyX", "m_BodyY", "m_BodyW", "m_BodyH"}.Contains(fi.Name))
            Assert.That(f.GetValue(actual), Iz.EqualTo(f.GetValue(expected)), f.Name)
        Next
        Assert.That(actual.m_logfont, Iz.EqualTo(expected.m_logfont))
        Assert.That(actual.tabs.Cast(Of CTab).Select(Function(t) t.title), Iz.EqualTo(expected.tabs.Cast(Of CTab).Select(Function(t) t.title)))
    End Sub

    ''' <summary>A new folder under the temporary folder (whose path the publishing lowercases).</summary>
    Public Function TempFolder() As String
        Return Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "lmtabctl-" & Guid.NewGuid().ToString())).FullName
    End Function

    Public Function Pages(ByVal tabctl As OBJTabCtl) As CLMObject()
        Return tabctl.m_objectwrp.Children.ToArray()
    End Function
End Module

''' <summary>The user's part in the panel tests: finds the panel's controls and raises their events.</summary>
Module User
    Public Function Field(Of T As Control)(ByVal panel As Control, ByVal name As String) As T
        Return CType(panel.Controls.Find(name, True)(0), T)
    End Function

    Public Sub Raise(ByVal ctrl As Control, ByVal onEvent As String, ByVal e As EventArgs)
        ctrl.GetType().GetMethod(onEvent, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(ctrl, {e})
    End Sub

    Public Sub Click(ByVal panel As Control, ByVal button As String)
        Raise(Field(Of Button)(panel, button), "OnClick", EventArgs.Empty)
    End Sub

    Public Sub Key(ByVal box As TextBox, ByVal k As Keys)
        Raise(box, "OnKeyUp", New KeyEventArgs(k))
    End Sub

    ''' <summary>Shows the settings panel as the editor does, in a properties TabPage.</summary>
    Public Function ShowPanel(ByVal tabctl As OBJTabCtl) As TabTabCtl
        Dim page As New TabPage
        tabctl.ShowTabElement(page)
        Return page.Controls.OfType(Of TabTabCtl).Single()
    End Function
End Module
