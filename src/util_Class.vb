' Shared helpers: serialise a ChannelClass or ChannelEventsClass to an indented XML string under a
' named root element and load one back, expand folder placeholders in paths, format seconds as
' minutes and seconds, and blank out characters unfit for file names. The XML pair write and read
' only the root; element content is delegated to each type's SaveToXML and LoadFromXML, so a new
' type needs a branch in both methods.
Imports System.IO
Imports System.Xml
Imports System.Windows.Forms.Application

Friend Class Util_Class
    Public Shared Function GetXMLString_FromOBJ(ByVal wOBJ As Object, ByVal RootElementName As String) As String
        Dim stringWriter As New StringWriter
        Dim xmlTextWriter As New XmlTextWriter(stringWriter)
        xmlTextWriter.Formatting = Formatting.Indented
        xmlTextWriter.WriteStartDocument()
        xmlTextWriter.WriteStartElement(RootElementName)
        If TypeOf wOBJ Is ChannelClass Then
            CType(wOBJ, ChannelClass).SaveToXML(xmlTextWriter)
        ElseIf TypeOf wOBJ Is ChannelEventsClass Then
            CType(wOBJ, ChannelEventsClass).SaveToXML(xmlTextWriter)
        Else
            Throw New ArgumentException("Invalid wOBJ type. Add type to if block to fix")
        End If
        ' WriteEndDocument closes the root element, and Close flushes the writer before the string
        ' is read.
        xmlTextWriter.WriteEndDocument()
        xmlTextWriter.Close()
        Return stringWriter.ToString
    End Function

    Public Shared Function LoadXMLString_ToOBJ(ByVal wOBJ As Object, ByVal RootElementName As String, ByVal XmlString As String) As Boolean
        Dim stringReader As New StringReader(XmlString)
        Dim xmlTextReader As New XmlTextReader(stringReader)
        ' With no resolver, external DTDs and entities are not fetched.
        xmlTextReader.XmlResolver = Nothing
        Try
            ' Skips nodes until the reader sits on the root start element or reaches the end;
            ' DoEvents keeps the UI responsive. The Catch only sees malformed XML.
            Do Until xmlTextReader.IsStartElement(RootElementName) Or xmlTextReader.EOF
                DoEvents()
                xmlTextReader.Read()
            Loop
        Catch ex As Exception
            'If there is an error with xml file...
            MsgBox("Error: Root element not found")
            Return False
        End Try
        If TypeOf wOBJ Is ChannelClass Then
            CType(wOBJ, ChannelClass).LoadFromXML(xmlTextReader, RootElementName)
        ElseIf TypeOf wOBJ Is ChannelEventsClass Then
            CType(wOBJ, ChannelEventsClass).LoadFromXML(xmlTextReader, RootElementName)
        Else
            Throw New ArgumentException("Invalid wOBJ type. Add type to if block to fix")
        End If

        Return True
    End Function

    Public Shared Function GetAbsolutePath(ByVal RelativePath As String) As String
        Dim res As String = RelativePath
        ' Each placeholder is matched case-insensitively and every occurrence is replaced, e.g.
        ' "{CommonApplicationData}\Little Piano\reg.dat".
        res = Replace(res, "{AppEXE}", My.Application.Info.DirectoryPath, 1, -1, CompareMethod.Text)
        res = Replace(res, "{MyDocuments}", Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), 1, -1, CompareMethod.Text)
        res = Replace(res, "{ApplicationData}", Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), 1, -1, CompareMethod.Text)
        res = Replace(res, "{CommonApplicationData}", Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), 1, -1, CompareMethod.Text)
        res = Replace(res, "{LocalApplicationData}", Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), 1, -1, CompareMethod.Text)
        res = Replace(res, "{Sys}", Environment.GetFolderPath(Environment.SpecialFolder.System), 1, -1, CompareMethod.Text)
        Return res
    End Function

    Public Shared Function Get_MMSS_Caption(ByVal Seconds As Double, Optional ByVal DisplayHH As Boolean = False) As String
        ' Example: 125.7 seconds gives Min 2 and sec 5, so "02:05"; with DisplayHH the format
        ' "00.0" gives "02:05.0".
        Dim Min As Integer = Int(Seconds / 60)
        Dim sec As Integer = Int(Seconds - (Min * 60))
        Dim wH As String = ""
        If DisplayHH = True Then wH = ".0"
        Return Format(Min, "00") & ":" & Format(sec, "00" & wH)
    End Function

    Public Shared Function FixFileName(ByVal filename As String) As String
        Dim s2 As String = Trim(filename)
        Dim NewString As String = ""
        For i As Integer = 1 To Len(s2)
            Dim c As String = Mid(s2, i, 1)
            'Codici ascii permessi per caratteri di testo in un nome di file
            If Asc(c) >= 32 And Asc(c) <= 126 Then
                Select Case c
                    Case "\", "/", ":", "*", "?", Chr(34), "<", ">", "|"
                        c = " "
                End Select
            Else
                c = " "
            End If
            NewString = NewString & c
        Next
        Return NewString
    End Function
End Class
