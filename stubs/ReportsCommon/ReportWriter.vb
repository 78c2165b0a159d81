' Stand-in for ReportsCommon's ReportWriter (Civil 3D reports library): writes the report's HTML
' file through System.Web.UI.HtmlTextWriter. Attributes added with AddAttribute go on the next
' element rendered.

Public Class ReportWriter

    Private m_Stream As StreamWriter
    Private m_Html As HtmlTextWriter

    Public Sub New(ByVal fileName As String)
        m_Stream = New StreamWriter(fileName, False, New System.Text.UTF8Encoding(False))
        m_Html = New HtmlTextWriter(m_Stream)
    End Sub

    Public Sub HtmlBegin()
        m_Html.WriteLine("<!DOCTYPE html>")
        m_Html.RenderBeginTag(HtmlTextWriterTag.Html)
    End Sub

    Public Sub HtmlEnd()
        m_Html.RenderEndTag()
        m_Html.WriteLine()
        m_Html.Flush()
        m_Stream.Close()
    End Sub

    Public Sub RenderHeader(ByVal title As String)
        m_Html.RenderBeginTag(HtmlTextWriterTag.Head)
        m_Html.AddAttribute("charset", "utf-8")
        m_Html.RenderBeginTag(HtmlTextWriterTag.Meta)
        m_Html.RenderEndTag()
        m_Html.RenderBeginTag(HtmlTextWriterTag.Title)
        m_Html.WriteEncodedText(title)
        m_Html.RenderEndTag()
        m_Html.RenderEndTag()
    End Sub

    Public Sub BodyBegin()
        m_Html.RenderBeginTag(HtmlTextWriterTag.Body)
    End Sub

    Public Sub BodyEnd()
        m_Html.RenderEndTag()
    End Sub

    Public Sub RenderH(ByVal text As String, ByVal level As Integer, ByVal align As String)
        m_Html.AddAttribute(HtmlTextWriterAttribute.Align, align)
        m_Html.RenderBeginTag("h" & level)
        m_Html.WriteEncodedText(text)
        m_Html.RenderEndTag()
    End Sub

    Public Sub RenderHr()
        m_Html.RenderBeginTag(HtmlTextWriterTag.Hr)
        m_Html.RenderEndTag()
    End Sub

    Public Sub RenderBr()
        m_Html.WriteBreak()
    End Sub

    ''' <summary>
    ''' One line of text, bold when asked, followed by a line break.
    ''' </summary>
    Public Sub RenderLine(ByVal text As String, ByVal bold As Boolean)
        If bold Then m_Html.RenderBeginTag(HtmlTextWriterTag.B)
        m_Html.WriteEncodedText(text)
        If bold Then m_Html.RenderEndTag()
        RenderBr()
    End Sub

    Public Sub TableBegin(ByVal border As String, ByVal width As String)
        m_Html.AddAttribute(HtmlTextWriterAttribute.Border, border)
        m_Html.AddAttribute(HtmlTextWriterAttribute.Width, width)
        m_Html.RenderBeginTag(HtmlTextWriterTag.Table)
    End Sub

    Public Sub TableEnd()
        m_Html.RenderEndTag()
    End Sub

    Public Sub TrBegin()
        m_Html.RenderBeginTag(HtmlTextWriterTag.Tr)
    End Sub

    Public Sub TrEnd()
        m_Html.RenderEndTag()
    End Sub

    Public Sub AddAttribute(ByVal attribute As HtmlTextWriterAttribute, ByVal value As String)
        m_Html.AddAttribute(attribute, value)
    End Sub

    ''' <summary>
    ''' One table cell with the text, aligned, bold when asked.
    ''' </summary>
    Public Sub RenderTd(ByVal text As String, ByVal bold As Boolean, ByVal align As String)
        m_Html.AddAttribute(HtmlTextWriterAttribute.Align, align)
        m_Html.RenderBeginTag(HtmlTextWriterTag.Td)
        If bold Then m_Html.RenderBeginTag(HtmlTextWriterTag.B)
        m_Html.WriteEncodedText(If(text, ""))
        If bold Then m_Html.RenderEndTag()
        m_Html.RenderEndTag()
    End Sub

End Class
