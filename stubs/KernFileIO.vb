' Stand-in for the web-page editor's document and page writer (KernFileIO). The editor cannot be
' had here; this writes and reads lines of text on a file or a stream.
Namespace KernFileIO

    Public Class KernFileIO
        ''' <summary>Written before every line by WriteString.</summary>
        Public strindent As String = ""
        Private ReadOnly m_writer As TextWriter
        Private ReadOnly m_reader As TextReader

        Public Sub New(ByVal stream As Stream, ByVal forWriting As Boolean)
            If forWriting Then
                m_writer = New StreamWriter(stream)
            Else
                m_reader = New StreamReader(stream)
            End If
        End Sub

        Public Sub New(ByVal path As String, ByVal forWriting As Boolean)
            Me.New(If(forWriting, CType(File.Create(path), Stream), File.OpenRead(path)), forWriting)
        End Sub

        Public Sub WriteString(ByVal s As String)
            m_writer.WriteLine(strindent & s)
        End Sub

        ''' <summary>Reads the next line; Nothing at the end.</summary>
        Public Sub LoadStringW(ByRef s As String)
            s = m_reader.ReadLine()
        End Sub

        Public Sub Close()
            If m_writer IsNot Nothing Then m_writer.Close()
            If m_reader IsNot Nothing Then m_reader.Close()
        End Sub
    End Class

End Namespace
