' Wraps the XmlWriter a SOAP client writes its message to and keeps a text copy of the message for
' logging. Most write calls go to the real writer first and are then repeated on a second,
' fragment-level writer that fills m_objBuilder; Xml flushes that second writer and returns the
' text. Document start and end, doctype and processing-instruction calls go only to the real
' writer, so the copy holds just the element content. Fragments queued with AddHeader before the
' SOAP Body is started are written raw, in one Header element, to both writers just ahead of Body.
Imports System.IO
Imports System.Text
Imports System.Xml

''' <summary>
''' XmlWriter handed to a SOAP client from GetWriterForMessage. Everything written goes on to the
''' real message writer and is copied into a string, read back through Xml for logging. Header
''' fragments given to AddHeader are written raw into a SOAP Header element just before the Body.
''' </summary>
Public Class XmlWriterSpy
    Inherits XmlWriter

    ''' <summary>
    ''' Only a Body start in this namespace triggers the header injection, so an envelope in any
    ''' other namespace gets none.
    ''' </summary>
    Private Const SOAP_ENVELOPE_NS As String = "http://schemas.xmlsoap.org/soap/envelope/"

    Private ReadOnly m_objWriter As XmlWriter
    Private ReadOnly m_objBuilder As New StringBuilder
    ''' <summary>
    ''' Writes into m_objBuilder. It is flushed by Xml, Flush, Close and WriteEndDocument, but it is
    ''' never closed.
    ''' </summary>
    Private ReadOnly m_objCopy As XmlWriter
    ''' <summary>
    ''' Fragments waiting for the next SOAP Body start. The list is emptied once they are written,
    ''' so each batch goes into one Header only.
    ''' </summary>
    Private ReadOnly m_arrHeaders As New System.Collections.Generic.List(Of String)

    Public Sub New(ByVal objWriter As XmlWriter)
        m_objWriter = objWriter
        Dim objSettings As New XmlWriterSettings
        ' Fragment conformance is needed because the copy never receives WriteStartDocument and so
        ' has to accept content with no prolog.
        objSettings.ConformanceLevel = ConformanceLevel.Fragment
        objSettings.OmitXmlDeclaration = True
        m_objCopy = XmlWriter.Create(New StringWriter(m_objBuilder), objSettings)
    End Sub

    ''' <summary>
    ''' Queues a raw XML fragment for the SOAP Header of the message being written.
    ''' </summary>
    Public Sub AddHeader(ByVal szHeader As String)
        ' A null or empty fragment is dropped. If only such fragments are queued, no empty Header
        ' element is produced.
        If Not String.IsNullOrEmpty(szHeader) Then m_arrHeaders.Add(szHeader)
    End Sub

    ''' <summary>
    ''' The message as written so far.
    ''' </summary>
    Public ReadOnly Property Xml() As String
        Get
            Try
                ' Any flush exception is swallowed, so a caller logging the message still gets the
                ' text already in the builder.
                m_objCopy.Flush()
            Catch ex As Exception
            End Try
            Return m_objBuilder.ToString()
        End Get
    End Property

    ''' <summary>
    ''' Read from the real writer, so the SOAP client's state checks follow the message writer and
    ''' not the copy.
    ''' </summary>
    Public Overrides ReadOnly Property WriteState() As WriteState
        Get
            Return m_objWriter.WriteState
        End Get
    End Property

    Public Overrides Sub Flush()
        m_objWriter.Flush()
        m_objCopy.Flush()
    End Sub

    Public Overrides Sub Close()
        ' Only the real writer is closed. The copy is just flushed, so Xml can still be read
        ' afterwards.
        m_objWriter.Close()
        m_objCopy.Flush()
    End Sub

    Public Overrides Function LookupPrefix(ByVal ns As String) As String
        Return m_objWriter.LookupPrefix(ns)
    End Function

    Public Overrides Sub WriteBase64(ByVal buffer() As Byte, ByVal index As Integer, ByVal count As Integer)
        m_objWriter.WriteBase64(buffer, index, count)
        m_objCopy.WriteBase64(buffer, index, count)
    End Sub

    Public Overrides Sub WriteCData(ByVal text As String)
        m_objWriter.WriteCData(text)
        m_objCopy.WriteCData(text)
    End Sub

    Public Overrides Sub WriteCharEntity(ByVal ch As Char)
        m_objWriter.WriteCharEntity(ch)
        m_objCopy.WriteCharEntity(ch)
    End Sub

    Public Overrides Sub WriteChars(ByVal buffer() As Char, ByVal index As Integer, ByVal count As Integer)
        m_objWriter.WriteChars(buffer, index, count)
        m_objCopy.WriteChars(buffer, index, count)
    End Sub

    Public Overrides Sub WriteComment(ByVal text As String)
        m_objWriter.WriteComment(text)
        m_objCopy.WriteComment(text)
    End Sub

    Public Overrides Sub WriteDocType(ByVal name As String, ByVal pubid As String, ByVal sysid As String, ByVal subset As String)
        ' Not repeated on the copy, which keeps element content only.
        m_objWriter.WriteDocType(name, pubid, sysid, subset)
    End Sub

    Public Overrides Sub WriteEndAttribute()
        m_objWriter.WriteEndAttribute()
        m_objCopy.WriteEndAttribute()
    End Sub

    Public Overrides Sub WriteEndDocument()
        m_objWriter.WriteEndDocument()
        ' The copy's open elements are left open. It is only flushed, so its text is complete up
        ' to here.
        m_objCopy.Flush()
    End Sub

    Public Overrides Sub WriteEndElement()
        m_objWriter.WriteEndElement()
        m_objCopy.WriteEndElement()
    End Sub

    Public Overrides Sub WriteEntityRef(ByVal name As String)
        m_objWriter.WriteEntityRef(name)
        m_objCopy.WriteEntityRef(name)
    End Sub

    Public Overrides Sub WriteFullEndElement()
        m_objWriter.WriteFullEndElement()
        m_objCopy.WriteFullEndElement()
    End Sub

    Public Overrides Sub WriteProcessingInstruction(ByVal name As String, ByVal text As String)
        m_objWriter.WriteProcessingInstruction(name, text)
    End Sub

    Public Overrides Sub WriteRaw(ByVal buffer() As Char, ByVal index As Integer, ByVal count As Integer)
        m_objWriter.WriteRaw(buffer, index, count)
        m_objCopy.WriteRaw(buffer, index, count)
    End Sub

    Public Overrides Sub WriteRaw(ByVal data As String)
        m_objWriter.WriteRaw(data)
        m_objCopy.WriteRaw(data)
    End Sub

    Public Overrides Sub WriteStartAttribute(ByVal prefix As String, ByVal localName As String, ByVal ns As String)
        m_objWriter.WriteStartAttribute(prefix, localName, ns)
        m_objCopy.WriteStartAttribute(prefix, localName, ns)
    End Sub

    Public Overrides Sub WriteStartDocument()
        ' Neither overload writes to the copy, so the logged text carries no XML declaration.
        m_objWriter.WriteStartDocument()
    End Sub

    Public Overrides Sub WriteStartDocument(ByVal standalone As Boolean)
        m_objWriter.WriteStartDocument(standalone)
    End Sub

    Public Overrides Sub WriteStartElement(ByVal prefix As String, ByVal localName As String, ByVal ns As String)
        ' The queued header fragments go in once, ahead of the SOAP Body.
        If m_arrHeaders.Count > 0 AndAlso localName = "Body" AndAlso ns = SOAP_ENVELOPE_NS Then
            ' With no prefix given, the one already bound to the envelope namespace on the real
            ' writer is reused, so Header carries the Envelope's prefix in both outputs.
            Dim szPrefix As String = If(prefix, m_objWriter.LookupPrefix(ns))
            m_objWriter.WriteStartElement(szPrefix, "Header", ns)
            m_objCopy.WriteStartElement(szPrefix, "Header", ns)
            For Each szHeader As String In m_arrHeaders
                ' WriteRaw neither escapes nor checks the text, so each fragment has to be
                ' well-formed XML on its own.
                m_objWriter.WriteRaw(szHeader)
                m_objCopy.WriteRaw(szHeader)
            Next
            m_objWriter.WriteEndElement()
            m_objCopy.WriteEndElement()
            m_arrHeaders.Clear()
        End If
        m_objWriter.WriteStartElement(prefix, localName, ns)
        m_objCopy.WriteStartElement(prefix, localName, ns)
    End Sub

    Public Overrides Sub WriteString(ByVal text As String)
        m_objWriter.WriteString(text)
        m_objCopy.WriteString(text)
    End Sub

    Public Overrides Sub WriteSurrogateCharEntity(ByVal lowChar As Char, ByVal highChar As Char)
        m_objWriter.WriteSurrogateCharEntity(lowChar, highChar)
        m_objCopy.WriteSurrogateCharEntity(lowChar, highChar)
    End Sub

    Public Overrides Sub WriteWhitespace(ByVal ws As String)
        m_objWriter.WriteWhitespace(ws)
        m_objCopy.WriteWhitespace(ws)
    End Sub

End Class
