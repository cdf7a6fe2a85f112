Imports System.Xml

Public Class URIReportParser
    Private StartDate As Date
    Private EndDate As Date
    Private URIRecords() As URIReportRecord


    ''' <summary>
    ''' Parses report XML given as a string. Every path is relative to the root element, so the root
    ''' must contain a FavoritesReport element with StartDate, EndDate and FavoriteStats children.
    ''' </summary>
    Public Sub Load(ByVal Input As String)
        'Parse an array of FavoriteStats child nodes
        Dim Doc As New XmlDocument
        Doc.LoadXml(Input)
        StartDate = Doc.DocumentElement.SelectSingleNode("FavoritesReport/StartDate").InnerText
        EndDate = Doc.DocumentElement.SelectSingleNode("FavoritesReport/EndDate").InnerText
        Dim FavoriteStatList As XmlNodeList
        FavoriteStatList = Doc.DocumentElement.SelectNodes("FavoritesReport/FavoriteStats")
        Dim FavoriteStat As XmlNode
        Dim Record As URIReportRecord
        ' One record is built per FavoriteStats node and kept in the next empty place of
        ' URIRecords, and an input without such nodes runs the loop zero times.
        ReDim URIRecords(FavoriteStatList.Count - 1)
        For Each FavoriteStat In FavoriteStatList
            Record = New URIReportRecord
            Record.URI = FavoriteStat.SelectSingleNode("FavURI").InnerText
            Record.TotalUsers = FavoriteStat.SelectSingleNode("TotalUsers").InnerText
            Record.NewUsers = FavoriteStat.SelectSingleNode("NewUsers").InnerText
            URIRecords(Array.IndexOf(URIRecords, Nothing)) = Record
        Next


    End Sub


End Class


''' <summary>
''' Holds one favorite's URI with its total and new user counts as Long values.
''' </summary>
Public Class URIReportRecord
    Public URI As String
    Public TotalUsers As Long
    Public NewUsers As Long
End Class
