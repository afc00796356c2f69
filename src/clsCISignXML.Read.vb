' Opens the settings file at the given path as XML and passes its reader on for parsing.
Imports System.Xml

Partial Public Class clsCISignXML

    Public Shared Function XMLReaderCISign(ByVal IniFile As String) As clsCISignSettings
        ' Using closes the file once parsing returns or throws.
        Using reader As XmlReader = New System.Xml.XmlTextReader(IniFile)
            Return XMLReaderCISignReader(reader)
        End Using
    End Function

End Class
