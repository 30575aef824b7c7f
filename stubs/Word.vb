' Stand-in for Microsoft Word's object model (Microsoft.Office.Interop.Word): Word is a host program
' and renderer that cannot run here. It opens a text file and exports its lines as a plain PDF in a
' standard PDF font, as many pages as the text needs; the options hold Word's own defaults.
Imports System.Text

Namespace Microsoft.Office.Interop.Word

    Public Enum WdExportFormat
        wdExportFormatPDF = 17
    End Enum

    Public Class Options
        Public Property CheckSpellingAsYouType As Boolean = True
        Public Property CheckGrammarAsYouType As Boolean = True
        Public Property CheckGrammarWithSpelling As Boolean = True
    End Class

    Public Class Application
        Public Property AutomationSecurity As Integer = 1
        Public Property DisplayAlerts As Integer = -1
        Public ReadOnly Property Options As New Options
        Public ReadOnly Property Documents As New Documents

        Public Sub Quit(Optional ByVal SaveChanges As Object = Nothing)
            Documents.CloseAll()
        End Sub
    End Class

    Public Class Documents
        Private ReadOnly m_open As New List(Of Document)

        Public Function Open(ByVal FileName As String) As Document
            Dim doc As New Document(Me, File.ReadAllLines(FileName))
            m_open.Add(doc)
            Return doc
        End Function

        Friend Sub Remove(ByVal doc As Document)
            m_open.Remove(doc)
        End Sub

        Friend Sub CloseAll()
            m_open.Clear()
        End Sub
    End Class

    Public Class Document
        Private Const LineWidth As Integer = 90
        Private Const LinesPerPage As Integer = 60
        Private ReadOnly m_owner As Documents
        Private ReadOnly m_lines As New List(Of String)

        Friend Sub New(ByVal owner As Documents, ByVal textLines As String())
            m_owner = owner
            For Each line In textLines
                Do
                    m_lines.Add(Left(line, LineWidth))
                    line = Mid(line, LineWidth + 1)
                Loop While line <> ""
            Next
        End Sub

        ''' <summary>
        ''' ExportFormat is ignored in this stub, which writes a text-only PDF whatever is passed,
        ''' while Word honours it and writes XPS for wdExportFormatXPS.
        ''' </summary>
        Public Sub ExportAsFixedFormat(ByVal OutputFileName As String, ByVal ExportFormat As WdExportFormat)
            Dim pageCount As Integer = Math.Max(1, (m_lines.Count + LinesPerPage - 1) \ LinesPerPage)
            Dim objects As New List(Of String)
            Dim kids As New StringBuilder
            For page = 0 To pageCount - 1
                kids.Append(4 + 2 * page & " 0 R ")
            Next
            objects.Add("<< /Type /Catalog /Pages 2 0 R >>")
            objects.Add("<< /Type /Pages /Kids [" & kids.ToString() & "] /Count " & pageCount & " >>")
            objects.Add("<< /Type /Font /Subtype /Type1 /BaseFont /Helvetica /Encoding /WinAnsiEncoding >>")
            For page = 0 To pageCount - 1
                Dim content As New StringBuilder("BT /F1 10 Tf 12 TL 50 800 Td")
                For Each line In m_lines.Skip(page * LinesPerPage).Take(LinesPerPage)
                    content.Append(" (" & line.Replace("\", "\\").Replace("(", "\(").Replace(")", "\)") & ") '")
                Next
                content.Append(" ET")
                objects.Add("<< /Type /Page /Parent 2 0 R /MediaBox [0 0 595 842] /Resources << /Font << /F1 3 0 R >> >> /Contents " & 5 + 2 * page & " 0 R >>")
                objects.Add("<< /Length " & content.Length & " >>" & vbLf & "stream" & vbLf & content.ToString() & vbLf & "endstream")
            Next
            ' One byte a character, so offsets and lengths count characters.
            Dim pdf As New StringBuilder("%PDF-1.4" & vbLf)
            Dim offsets As New List(Of Integer)
            For i = 0 To objects.Count - 1
                offsets.Add(pdf.Length)
                pdf.Append(i + 1 & " 0 obj" & vbLf & objects(i) & vbLf & "endobj" & vbLf)
            Next
            Dim xref As Integer = pdf.Length
            pdf.Append("xref" & vbLf & "0 " & objects.Count + 1 & vbLf & "0000000000 65535 f " & vbLf)
            For Each offset In offsets
                pdf.Append(offset.ToString("D10") & " 00000 n " & vbLf)
            Next
            pdf.Append("trailer" & vbLf & "<< /Size " & objects.Count + 1 & " /Root 1 0 R >>" & vbLf & "startxref" & vbLf & xref & vbLf & "%%EOF" & vbLf)
            File.WriteAllBytes(OutputFileName, Encoding.GetEncoding(1252).GetBytes(pdf.ToString()))
        End Sub

        ''' <summary>
        ''' SaveChanges is ignored here, as in Quit: the stub has nothing to save, while Word saves,
        ''' discards or prompts as the argument says.
        ''' </summary>
        Public Sub Close(Optional ByVal SaveChanges As Object = Nothing)
            m_owner.Remove(Me)
        End Sub
    End Class

End Namespace
