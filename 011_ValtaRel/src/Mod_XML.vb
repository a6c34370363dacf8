' Reads XML files into flat lists of records. One reader collects Header elements under Document
' elements anywhere in the file; the other collects Column elements under Document/Body. Both load
' the file with the XML resolver disabled and map child elements by name. On any load or
' conversion failure, each returns whatever it collected before the error, which may be an empty
' list.
Imports System.Xml

Module Mod_XML

    Public Class ColumnData_Header
        Public Property ID As Long
        Public Property Flag As String
        Public Property Sender As String
        Public Property Timestamp As String
    End Class

    Public Class ColumnData_Body
        Public Property Name As String
        Public Property Value As String
    End Class


    Public Function ReadXmlData_Header(filePath As String) As List(Of ColumnData_Header)
        Dim CurrentColumnDataList As New List(Of ColumnData_Header)

        Try
            Dim doc As New XmlDocument()
            ' Setting XmlResolver to Nothing stops the document from resolving external references
            ' such as a DTD while loading.
            doc.XmlResolver = Nothing
            Dim nodes As XmlNodeList

            doc.Load(filePath)
            nodes = doc.SelectNodes("//Document/Header")
            For Each colNode As XmlNode In nodes
                ' A missing child element gives Nothing through ?., which becomes 0 for ID.
                ' Non-numeric ID text throws instead, which ends the loop with the records read so
                ' far.
                Dim columnData As New ColumnData_Header With {.ID = colNode("ID")?.InnerText, .Flag = colNode("Flag")?.InnerText, .Sender = colNode("Sender")?.InnerText, .Timestamp = colNode("Timestamp")?.InnerText}
                CurrentColumnDataList.Add(columnData)
            Next
        Catch ex As Exception
            ' Fehlerbehandlung, falls die Datei nicht geladen werden kann oder ungültig ist
            Console.WriteLine("Fehler beim Auslesen der XML-Datei: " & ex.Message)
        End Try

        Return CurrentColumnDataList
    End Function

    Public Function ReadXmlData_Body(filePath As String) As List(Of ColumnData_Body)
        Dim CurrentColumnDataList As New List(Of ColumnData_Body)

        Try
            Dim doc As New XmlDocument()
            doc.XmlResolver = Nothing
            Dim nodes As XmlNodeList

            doc.Load(filePath)
            nodes = doc.SelectNodes("//Document/Body/Column")
            For Each colNode As XmlNode In nodes
                ' Name and Value stay Nothing when a Column lacks that child element.
                Dim columnData As New ColumnData_Body With {.Name = colNode("Name")?.InnerText, .Value = colNode("Value")?.InnerText}
                CurrentColumnDataList.Add(columnData)
            Next
        Catch ex As Exception
            ' Fehlerbehandlung, falls die Datei nicht geladen werden kann oder ungültig ist
            Console.WriteLine("Fehler beim Auslesen der XML-Datei: " & ex.Message)
        End Try

        Return CurrentColumnDataList
    End Function


End Module
