''' <summary>Job 3: the settings panel shows the stored values and each edit changes the tab control.</summary>
Public Class PanelTests
    Private kernel As CLMKernel
    Private tabctl As OBJTabCtl

    <SetUp>
    Public Sub NewEditor()
        ' A new editor session: no settings panel made yet.
        KernelManageObject.CLMManageObject.m_tabelems.Clear()
        kernel = New CLMKernel
        tabctl = NewTabCtl(kernel)
    End Sub

    <Test>
    Public Sub PanelShowsEveryStoredValue()
        Dim panel As TabTabCtl = ShowPanel(tabctl)
        Assert.That(Field(Of TextBox)(panel, "txtCornerRoundness").Text, Iz.EqualTo("5"))
        Assert.That(Field(Of ComboBox)(panel, "ComboSrolling").SelectedIndex, Iz.EqualTo(4))
        Assert.That(Field(Of ComboBox)(panel, "cboFontSize").Text, Iz.EqualTo("14"))
    End Sub
End Class
