Namespace Global.ProjectXmlAndImge
    Public Class docConfigLib
        '读取xml文件，读不到时返回Nothing
        Public Function loadXml(ByVal path As String) As Xml.XmlDocument
            ' Any load failure, whether a missing file or bad XML, returns Nothing, so callers
            ' must check the result before using it.
            Try
                Dim xmlDoc As New Xml.XmlDocument
                xmlDoc.Load(path)
                Return xmlDoc
            Catch ex As Exception
                Return Nothing
            End Try
        End Function
    End Class
End Namespace
