' The example host's window: the page with the tab control drawn by its own Draw, repainted on the
' kernel's notifications, and beside it the editor's properties TabPage with the settings panel.
Public Class PageWindow
    Inherits Form

    Private ReadOnly m_kernel As CLMKernel
    Private ReadOnly m_tabctl As OBJTabCtl
    Private ReadOnly m_page As New Panel With {.Dock = DockStyle.Fill, .BackColor = Color.White}

    Public Sub New(ByVal kernel As CLMKernel, ByVal tabctl As OBJTabCtl)
        m_kernel = kernel
        m_tabctl = tabctl
        Text = "LMTabCtl example - " & tabctl.ObjectName
        ClientSize = New Size(880, 500)
        Dim properties As New TabControl With {.Dock = DockStyle.Right, .Width = 330}
        Dim propertiesPage As New TabPage("Properties")
        properties.TabPages.Add(propertiesPage)
        Controls.Add(m_page)
        Controls.Add(properties)
        AddHandler m_page.Paint, AddressOf PaintPage
        AddHandler m_kernel.Changed, Sub(name) m_page.Invalidate()
        tabctl.ShowTabElement(propertiesPage)
    End Sub

    Private Sub PaintPage(ByVal sender As Object, ByVal e As PaintEventArgs)
        Dim wrp As CLMObject = m_tabctl.m_objectwrp
        m_tabctl.Draw(e.Graphics, wrp.x, wrp.y, wrp.w, wrp.h)
    End Sub
End Class
