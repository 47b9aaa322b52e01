' Stand-in for the vendor library's (AxdlLibrary) request, response and data classes, with the members the download dialog reads.
Namespace AxdlLibrary.Api.Requests
    Public MustInherit Class AxdlRequest
        Private _url As Uri
        Private _web As WebRequest
        Private _aborted As Boolean

        Friend Property TickerName As String
        Public Property Response As Object

        ' The address last fetched for this request (Nothing before the first fetch).
        Public Function GetRequestUrl() As Uri
            Return _url
        End Function

        Friend ReadOnly Property Aborted As Boolean
            Get
                SyncLock Me
                    Return _aborted
                End SyncLock
            End Get
        End Property

        Friend Sub Begin(url As Uri, web As WebRequest)
            SyncLock Me
                If _aborted Then Throw New WebException("The request was aborted.", WebExceptionStatus.RequestCanceled)
                _url = url
                _web = web
            End SyncLock
        End Sub

        Friend Sub Abort()
            SyncLock Me
                _aborted = True
                If _web IsNot Nothing Then _web.Abort()
            End SyncLock
        End Sub
    End Class

    Public Class LoadYahooHistoricalDataRequest : Inherits AxdlRequest : End Class
    Public Class LoadGoogleHistoricalDataRequest : Inherits AxdlRequest : End Class
    Public Class LoadPIFINHistoricalDataRequest : Inherits AxdlRequest : End Class
    Public Class LoadYahooDividendsDataRequest : Inherits AxdlRequest : End Class
    Public Class LoadOptionExpirationDatesRequest : Inherits AxdlRequest : End Class
    Public Class LoadYahooOptionsDataRequest : Inherits AxdlRequest : End Class
    Public Class LoadCBOEOptionDataRequest : Inherits AxdlRequest : End Class
    Public Class LoadBtcEDataRequest : Inherits AxdlRequest : End Class
End Namespace

Namespace AxdlLibrary.Api.Responses
    Public Class LoadYahooHistoricalDataResponse
        Public Property HistoricalData As YahooHistoricalData
    End Class

    Public Class LoadGoogleHistoricalDataResponse
        Public Property HistoricalData As GoogleHistoricalData
    End Class

    Public Class LoadPIFINHistoricalDataResponse
        Public Property PIFINHistoricalData As PIFINHistoricalData
    End Class

    Public Class LoadYahooDividendsDataResponse
        Public Property YahooDividendData As YahooDividendData
    End Class

    Public Class LoadYahooOptionsDataResponse
        Public Property YahooOptionData As YahooOptionsData
    End Class

    Public Class LoadCBOEOptionDataResponse
        Public Property Stock As CBOEStock
    End Class

    Public Class LoadBtcEDataResponse
        Public Property HistoricalData As CryptoEHistoricalData
    End Class
End Namespace

Namespace AxdlLibrary.Api.Data
    Public Class YahooHistoricalParameter
        Public Property QuoteDate As Date
        Public Property Open As Decimal
        Public Property High As Decimal
        Public Property Low As Decimal
        Public Property Close As Decimal
        Public Property Volume As Long
        Public Property AdjClose As Decimal
    End Class

    Public Class PIFINHistoricalParameter : Inherits YahooHistoricalParameter
        Public Property OpenInterest As Long
    End Class

    Public Class YahooHistoricalData
        Public Property TickerName As String
        Public Property ParameterList As New List(Of YahooHistoricalParameter)
    End Class

    Public Class GoogleHistoricalData : Inherits YahooHistoricalData : End Class

    Public Class PIFINHistoricalData
        Public Property TickerName As String
        Public Property ParameterList As New List(Of PIFINHistoricalParameter)
    End Class

    Public Class YahooDividend
        Public Property DividendDate As Date
        Public Property Dividend As Decimal
    End Class

    Public Class YahooDividendData
        Public Property TickerName As String
        Public Property Dividends As New List(Of YahooDividend)
    End Class

    Public Class YahooOption
        Public Property Change As Decimal
    End Class

    Public Class CBOEOption : Inherits YahooOption
        Public Property Name As String
        Public Property ExpirationDate As Date
        Public Property Strike As Decimal
        Public Property LastSalePrice As Decimal
        Public Property Net As Decimal
        Public Property Bid As Decimal
        Public Property Ask As Decimal
        Public Property Volume As Decimal
        Public Property OpenInterest As Decimal
    End Class

    ' The option lists hold CBOEOption instances.
    Public Class YahooOptionsData
        Public Property CallOptions As New List(Of YahooOption)
        Public Property PutOptions As New List(Of YahooOption)
    End Class

    Public Class CBOEStock
        Public Property Name As String
        Public Property Price As Decimal
        Public Property Net As Decimal
        Public Property StockDate As Date
        Public Property Bid As Decimal
        Public Property Ask As Decimal
        Public Property Size As Long
        Public Property Volume As Long
        Public Property CallOptions As New List(Of CBOEOption)
        Public Property PutOptions As New List(Of CBOEOption)
    End Class

    Public Class BtcE
        Public Property QuoteDate As Date
        Public Property Open As Decimal
        Public Property High As Decimal
        Public Property Low As Decimal
        Public Property Close As Decimal
        Public Property VolFrom As Decimal
        Public Property VolTo As Decimal
    End Class

    Public Class CryptoEHistoricalData
        Public Property ParameterList As New List(Of BtcE)
    End Class
End Namespace
