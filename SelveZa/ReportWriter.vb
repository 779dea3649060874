Imports System.Web.UI

''' <summary>
''' Writes the HTML report into a file through HtmlTextWriter, element by element. HtmlEnd closes
''' the file.
''' </summary>
Friend Class ReportWriter
    ''' <summary>
    ''' Owns the StreamWriter it wraps; nothing flushes or closes the file until HtmlEnd, which must
    ''' be the last call made.
    ''' </summary>
    Private ReadOnly m_Html As HtmlTextWriter

    Public Sub New(ByVal sFileName As String)
        ' False overwrites any existing file; the UTF-8 encoding matches the charset that
        ' RenderHeader declares.
        m_Html = New HtmlTextWriter(New IO.StreamWriter(sFileName, False, Text.Encoding.UTF8))
    End Sub

    ''' <summary>An attribute for the next element begun.</summary>
    Public Sub AddAttribute(ByVal eKey As HtmlTextWriterAttribute, ByVal sValue As String)
        ' HtmlTextWriter holds added attributes until the next RenderBeginTag, which writes and
        ' clears them, so these calls must come just before the tag they belong to. A Nothing
        ' value is dropped, which is how callers leave an attribute out.
        If sValue IsNot Nothing Then m_Html.AddAttribute(eKey, sValue)
    End Sub

    Private Sub Element(ByVal eTag As HtmlTextWriterTag, ByVal sText As String)
        m_Html.RenderBeginTag(eTag)
        ' Text is HTML-encoded, so characters such as < and & show as written; Nothing still
        ' writes the element, empty, rather than skipping it.
        m_Html.WriteEncodedText(If(sText, ""))
        m_Html.RenderEndTag()
    End Sub

    Private Sub EmptyElement(ByVal eTag As HtmlTextWriterTag)
        ' Begin and end stay paired even with no content, so the writer's stack of open tags stays
        ' balanced for the End calls that follow.
        m_Html.RenderBeginTag(eTag)
        m_Html.RenderEndTag()
    End Sub

    Public Sub HtmlBegin()
        m_Html.RenderBeginTag(HtmlTextWriterTag.Html)
    End Sub

    ''' <summary>
    ''' Each End call closes the innermost open tag, so closing calls must mirror the Begin calls in
    ''' reverse; the body must already be closed here. Closing the writer also closes the file.
    ''' </summary>
    Public Sub HtmlEnd()
        m_Html.RenderEndTag()
        m_Html.Close()
    End Sub

    Public Sub RenderHeader(ByVal sTitle As String)
        m_Html.RenderBeginTag(HtmlTextWriterTag.Head)
        ' Queued for the meta tag begun next, giving a UTF-8 charset declaration.
        m_Html.AddAttribute("charset", "utf-8")
        EmptyElement(HtmlTextWriterTag.Meta)
        Element(HtmlTextWriterTag.Title, sTitle)
        m_Html.RenderEndTag()
    End Sub

    Public Sub BodyBegin()
        m_Html.RenderBeginTag(HtmlTextWriterTag.Body)
    End Sub

    Public Sub BodyEnd()
        m_Html.RenderEndTag()
    End Sub

    ''' <summary>A heading of the given level (1 for h1).</summary>
    Public Sub RenderH(ByVal sText As String, ByVal iLevel As Integer, ByVal sAlign As String)
        AddAttribute(HtmlTextWriterAttribute.Align, sAlign)
        ' Level 2 builds "H2", parsed to HtmlTextWriterTag.H2; a level outside 1 to 6 names no
        ' member and Enum.Parse throws.
        Element(CType([Enum].Parse(GetType(HtmlTextWriterTag), "H" & iLevel), HtmlTextWriterTag), sText)
    End Sub

    Public Sub RenderHr()
        EmptyElement(HtmlTextWriterTag.Hr)
    End Sub

    Public Sub RenderBr()
        m_Html.WriteBreak()
    End Sub

    ''' <summary>A line of text, bold or not, ended by a line break.</summary>
    Public Sub RenderLine(ByVal sText As String, ByVal bBold As Boolean)
        If bBold Then Element(HtmlTextWriterTag.B, sText) Else m_Html.WriteEncodedText(sText)
        RenderBr()
    End Sub

    Public Sub TableBegin(ByVal sBorder As String, ByVal sWidth As String)
        AddAttribute(HtmlTextWriterAttribute.Border, sBorder)
        AddAttribute(HtmlTextWriterAttribute.Width, sWidth)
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

    ''' <summary>A cell with its text; each attribute given as Nothing is left out.</summary>
    Public Sub RenderTd(ByVal sText As String, ByVal bBold As Boolean, ByVal sAlign As String, ByVal sVAlign As String,
                        ByVal sWidth As String, ByVal sHeight As String, ByVal sBgColor As String, ByVal sStyle As String)
        AddAttribute(HtmlTextWriterAttribute.Align, sAlign)
        AddAttribute(HtmlTextWriterAttribute.Valign, sVAlign)
        AddAttribute(HtmlTextWriterAttribute.Width, sWidth)
        AddAttribute(HtmlTextWriterAttribute.Height, sHeight)
        AddAttribute(HtmlTextWriterAttribute.Bgcolor, sBgColor)
        AddAttribute(HtmlTextWriterAttribute.Style, sStyle)
        m_Html.RenderBeginTag(HtmlTextWriterTag.Td)
        If bBold Then Element(HtmlTextWriterTag.B, sText) Else m_Html.WriteEncodedText(If(sText, ""))
        m_Html.RenderEndTag()
    End Sub

End Class
