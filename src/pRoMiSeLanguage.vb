Imports System.Xml

Namespace pRoMiSeLanguage

    Public Class pRoMiSeLanguage

        ''' <summary>
        ''' Loads the XML file on each call and returns, in file order, the text of each root-level
        ''' Text element that matches pageID, typeID and langID; itemID -1 keeps every item. No
        ''' match gives an empty list.
        ''' </summary>
        Public Shared Function ListLangInfo(ByVal pageID As Integer, ByVal typeID As Integer, ByVal itemID As Integer, ByVal langID As Integer, ByVal filePath As String) As List(Of Language_Data)
            Dim listLang As New List(Of Language_Data)
            Dim langData As Language_Data
            Dim xmlDoc As New XmlDocument

            Using reader As New IO.StreamReader(filePath)
                xmlDoc.Load(reader)
            End Using

            For Each node As XmlElement In xmlDoc.DocumentElement.SelectNodes("Text")
                ' And and Or evaluate both sides, so every Text element needs numeric PageID,
                ' TypeID, LangID and ItemID attributes, even when itemID is -1; CInt fails on a
                ' missing one.
                If CInt(node.GetAttribute("PageID")) = pageID And CInt(node.GetAttribute("TypeID")) = typeID And CInt(node.GetAttribute("LangID")) = langID Then
                    If itemID = -1 Or CInt(node.GetAttribute("ItemID")) = itemID Then
                        langData = New Language_Data
                        langData.Lang = node.InnerText
                        listLang.Add(langData)
                    End If
                End If
            Next

            Return listLang
        End Function

    End Class

    Public Class Language_Data
        Public Lang As String
    End Class

End Namespace
