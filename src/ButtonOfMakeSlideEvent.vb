Imports System.Xml

''' <summary>
''' Reads JMA's weather forecasts: the Atom feed of regular reports, and the 府県天気予報 and
''' 府県週間天気予報 documents it links.
''' </summary>
Friend Class ButtonOfMakeSlideEvent

    ' JMA_FEED_URL points the feed elsewhere, such as a stand-in on this machine.
    Private Shared ReadOnly FeedUrl As String =
        If(Environment.GetEnvironmentVariable("JMA_FEED_URL"), "https://www.data.jma.go.jp/developer/xml/feed/regular.xml")

    ''' <summary>
    ''' Puts into UrlT(urlIndex) and urlW(urlIndex) the newest 府県天気予報 and 府県週間天気予報 of the
    ''' office that issues forecasts for prefName. Errflag is 1 when the name is not in the table,
    ''' -1 when the feed cannot be read, 0 otherwise; a report the feed lacks is left "".
    ''' </summary>
    Friend Sub JmaUrlF(urlIndex As Integer, prefName As String, ByRef UrlT() As String, ByRef UrlT2() As String,
                       ByRef UrlW2() As String, ByRef urlW() As String, ByRef Errflag As Integer)
        Dim prefIndex As Integer = Array.IndexOf(SharedCommonClass.PrefNameArray, prefName)
        If prefIndex < 0 Then
            Errflag = 1
            Exit Sub
        End If
        ' RegionNo holds the running total of names, so the first region whose total passes the
        ' index holds the name.
        Dim m As Integer = 0
        Do While prefIndex >= SharedCommonClass.RegionNo(m)
            m += 1
        Loop
        With SharedCommonClass.RegionTable(m)
            Dim office As String = .LMO(prefIndex - (SharedCommonClass.RegionNo(m) - .NumPref))

            Dim feed As New XmlDocument
            Try
                feed.Load(SharedCommonClass.ClientContent.GetStreamAsync(FeedUrl).Result)
            Catch ex As Exception
                Errflag = -1
                Exit Sub
            End Try
            Errflag = 0
            Dim nsmgr As New XmlNamespaceManager(feed.NameTable)
            nsmgr.AddNamespace("a", "http://www.w3.org/2005/Atom")
            UrlT(urlIndex) = NewestLink(feed, nsmgr, office, "府県天気予報")
            urlW(urlIndex) = NewestLink(feed, nsmgr, office, "府県週間天気予報")
        End With
    End Sub

    ''' <summary>
    ''' The link, resolved against the feed's address, of the newest entry with the title (with or
    ''' without （Ｒ１）) whose author is the office.
    ''' </summary>
    Private Function NewestLink(feed As XmlDocument, nsmgr As XmlNamespaceManager, office As String, title As String) As String
        Dim newest As XmlNode = Nothing
        For Each entry As XmlNode In feed.SelectNodes("/a:feed/a:entry", nsmgr)
            Dim entryTitle As String = entry.SelectSingleNode("a:title", nsmgr)?.InnerText
            If (entryTitle = title Or entryTitle = title & "（Ｒ１）") And
                    entry.SelectSingleNode("a:author/a:name", nsmgr)?.InnerText = office Then
                If newest Is Nothing OrElse Updated(entry, nsmgr) > Updated(newest, nsmgr) Then newest = entry
            End If
        Next
        If newest Is Nothing Then Return ""
        Return New Uri(New Uri(FeedUrl), newest.SelectSingleNode("a:link/@href", nsmgr).Value).AbsoluteUri
    End Function

    Private Function Updated(entry As XmlNode, nsmgr As XmlNamespaceManager) As DateTimeOffset
        Return XmlConvert.ToDateTimeOffset(entry.SelectSingleNode("a:updated", nsmgr).InnerText)
    End Function

    ''' <summary>
    ''' Downloads and loads a JMA report, with a namespace manager for its parts; doc is Nothing
    ''' when that fails.
    ''' </summary>
    Friend Sub XmlLoad(url As String, ByRef doc As XmlDocument, ByRef nsmgr As XmlNamespaceManager)
        doc = New XmlDocument
        Try
            doc.Load(SharedCommonClass.ClientContent.GetStreamAsync(url).Result)
        Catch ex As Exception
            doc = Nothing
            Exit Sub
        End Try
        nsmgr = New XmlNamespaceManager(doc.NameTable)
        nsmgr.AddNamespace("jmx", "http://xml.kishou.go.jp/jmaxml1/")
        nsmgr.AddNamespace("ib", "http://xml.kishou.go.jp/jmaxml1/informationBasis1/")
        nsmgr.AddNamespace("b", "http://xml.kishou.go.jp/jmaxml1/body/meteorology1/")
    End Sub

    ''' <summary>
    ''' area1: the areas of the first time series of 府県天気予報's 区域予報; station1: the stations
    ''' of its 地点予報; station2: the stations of 府県週間天気予報's 地点予報.
    ''' </summary>
    Friend Sub WeatherArray(pfd As XmlDocument, pfw As XmlDocument, ByRef area1() As String, ByRef station1() As String, ByRef station2() As String)
        area1 = Names(pfd, SharedCommonClass.XmlNamSpcT, "(//b:MeteorologicalInfos[@type='区域予報'])[1]/b:TimeSeriesInfo[1]//b:Area/b:Name")
        station1 = Names(pfd, SharedCommonClass.XmlNamSpcT, "//b:MeteorologicalInfos[@type='地点予報']//b:Station/b:Name")
        station2 = Names(pfw, SharedCommonClass.XmlNamSpcW, "//b:MeteorologicalInfos[@type='地点予報']//b:Station/b:Name")
    End Sub

    Private Function Names(doc As XmlDocument, nsmgr As XmlNamespaceManager, path As String) As String()
        Return doc.SelectNodes(path, nsmgr).Cast(Of XmlNode)().Select(Function(node) node.InnerText).ToArray()
    End Function

End Class
