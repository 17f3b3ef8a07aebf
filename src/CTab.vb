''' <summary>
''' One tab of the tab control: its title, the title's measured size, and where the tab and its
''' title sit in the header (whole pixels, set by the bitmap build).
''' </summary>
Public Class CTab
    Public title As String = ""
    Public titlemetrics As Size
    Public butwidth As Integer
    Public butoffset As Integer
    Public titleoffsetx As Integer
    Public titleoffsety As Integer

    Public Sub CalcTitleWidth(ByVal graphics As Graphics, ByVal font As Font)
        titlemetrics = Size.Ceiling(graphics.MeasureString(title, font))
    End Sub
End Class
