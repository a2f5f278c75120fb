' Builds a per-client bill for one exchange and trading day by running SQL text through the data
' layer inherited from ApexClass, plus a flattened variant for mobile callers. ClientBill
' validates the request, runs a first query to learn the exchange's mode, then picks one of two
' query shapes for that mode and returns the resulting table. ClientBillMobile calls ClientBill
' and reshapes each returned row into up to two rows of a fixed eight-column table. The methods
' share instance state: ClientBill stores credentials, the hash and the detected mode in fields,
' and the mobile path reads that mode back, so its value only reflects a ClientBill call made on
' the same instance. Most failures are reported through ClientExchBillErrorMessage instead of
' being thrown.
Imports LDRakshakDll.Apex.Common.Generic
Imports System.Data.SqlClient
Imports System.Text
Imports Resources


Namespace LDRakshakDll.Apex.LDRakshak.Dll


    ''' <summary>
    ''' Sealed, so callers can only reuse the base-class request validation and data access through
    ''' these two public entry points.
    ''' </summary>
    Public NotInheritable Class ClientExchangeBill : Inherits ApexClass

        ''' <summary>
        ''' Holds the outcome of the most recent call on this instance. It is set to the resource
        ''' text used as the success marker once validation passes, and is replaced by a failure or
        ''' exception message later. Callers must read it after each call, because a returned table
        ''' does not by itself mean success.
        ''' </summary>
        Public ClientExchBillErrorMessage As String = String.Empty

#Region "Declarations"

        ''' <summary>
        ''' Login, password and hash are cached here per call so that both GetData calls in
        ''' ClientBill use the same values. Each new call overwrites them.
        ''' </summary>
        Private mLoginId As String
        Private mPassword As String
        Private mHash As String
        Private mTransactionDate As DateTime
        Private mDirectory As String
        ''' <summary>
        ''' Starts from a looked-up constant and is replaced inside ClientBill after the exchange
        ''' query succeeds. ClientBillMobile reads it to decide whether the mode-specific columns
        ''' exist in the returned rows.
        ''' </summary>
        Private mCashOrFutures As Integer = ConstantLookup.GetInt32(5052)

#End Region


        ''' <summary>
        ''' Outcomes: validation failure gives Nothing, a failed exchange lookup gives an empty new
        ''' table, and an exception in the main query also gives Nothing. A main query that reports
        ''' a failure status still returns whatever GetData produced. In every one of these cases
        ''' the message field explains what happened.
        ''' </summary>
        Public Function ClientBill(ByVal LoginId As String, ByVal Password As String, ByVal DataString As String, ByVal TransactionDate As Date, ByVal LocalOutPutDirectory As String, ByVal CalledFrom As String, ByVal BranchCode As String, ByVal ClientCode As String, ByVal ExchangeCode As String, ByVal NCashOrFutures As Integer, ByVal ComputerName As String) As DataTable

            Dim clientOrderBook As String = String.Empty
            Dim ErrorMessage As String

            Dim OrderBookBO As DataTable
            Dim exchangeTable As DataTable

            mLoginId = LoginId
            mPassword = Password
            ' The hash is one piece of DataString, split on a looked-up separator character, with
            ' the piece chosen by a looked-up index. This runs before validation and outside any
            ' Try, so a DataString with too few pieces throws straight to the caller.
            mHash = DataString.Split(New Char() {ChrW(ConstantLookup.GetInt32(4748))})(ConstantLookup.GetInt32(4752))
            mDirectory = LocalOutPutDirectory
            mTransactionDate = TransactionDate


            ' One CalledFrom value is mapped to another before validation, so both spellings pass
            ' the same check in ValidateRequest.
            If CalledFrom = ResourceStrings.GetString(49416) Then
                CalledFrom = ResourceStrings.GetString(36031)
            End If

            ' On a failed check the message comes from the base class and Nothing is
            ' returned rather than a new table.
            If Not (ValidateRequest(mLoginId, mPassword, DataString, mDirectory, CalledFrom, BranchCode, ComputerName) = True) Then
                ClientExchBillErrorMessage = Me.RequestErrorMessage
                Return Nothing
            End If

            ' The default message is the same resource text the status checks below compare
            ' against, so a call that completes with no failure leaves this success marker in the
            ' field.
            ClientExchBillErrorMessage = ResourceStrings.GetString(1031)

            ErrorMessage = String.Empty
            clientOrderBook = ""


            ' The first query only filters on the exchange code. Its result decides the mode, and
            ' so which query shape is built next.
            clientOrderBook &= ResourceStrings.GetString(49447)
            clientOrderBook &= ResourceStrings.GetString(49522)
            clientOrderBook &= String.Format(ResourceStrings.GetString(49563), SqlText(ExchangeCode))

            exchangeTable = GetData(clientOrderBook, mLoginId, mPassword, mHash, ErrorMessage)

            ' GetData's status is read back through ErrorMessage. Only the slice at the looked-up
            ' start and length is compared with the success text, so trailing detail after a
            ' success prefix is tolerated.
            If Not (Mid(ErrorMessage, ConstantLookup.GetInt32(4768), ConstantLookup.GetInt32(4772)) = ResourceStrings.GetString(1031)) Then
                ClientExchBillErrorMessage = ErrorMessage
                Return New DataTable()
            Else


                ' The caller's NCashOrFutures is always discarded. It is reset to a looked-up
                ' default and then taken from the exchange table when that table has enough rows.
                ' This step sits outside the Try, so a Nothing exchangeTable throws to the caller.
                NCashOrFutures = ConstantLookup.GetInt32(4788)
                If exchangeTable.Rows.Count > ConstantLookup.GetInt32(4792) Then
                    NCashOrFutures = CInt(exchangeTable.Rows(ConstantLookup.GetInt32(4796))(ResourceStrings.GetString(49610)))
                End If

                ' The mode is stored on the instance so that ClientBillMobile, which runs after
                ' this method returns, can branch on it.
                mCashOrFutures = NCashOrFutures
                clientOrderBook = ""


                Try

                    ' The two branches produce different query shapes with different result
                    ' columns. ClientBillMobile relies on the mode stored above to know which
                    ' columns it may read.
                    If NCashOrFutures = ConstantLookup.GetInt32(4800) Then

                        clientOrderBook = ""
                        clientOrderBook = clientOrderBook & ResourceStrings.GetString(49639)
                        clientOrderBook = clientOrderBook & ResourceStrings.GetString(49756)
                        clientOrderBook = clientOrderBook & ResourceStrings.GetString(49839)
                        clientOrderBook = clientOrderBook & ResourceStrings.GetString(49926)
                        clientOrderBook = clientOrderBook & ResourceStrings.GetString(50082)
                        clientOrderBook = clientOrderBook & ResourceStrings.GetString(50149)
                        clientOrderBook = clientOrderBook & ResourceStrings.GetString(50276)
                        clientOrderBook = clientOrderBook & ResourceStrings.GetString(50276)
                        clientOrderBook = clientOrderBook & ResourceStrings.GetString(50373)
                        clientOrderBook = clientOrderBook & ResourceStrings.GetString(50509)
                        clientOrderBook = clientOrderBook & ResourceStrings.GetString(50803)
                        clientOrderBook = clientOrderBook & ResourceStrings.GetString(50935)
                        clientOrderBook = clientOrderBook & ResourceStrings.GetString(50998)
                        clientOrderBook = clientOrderBook & ResourceStrings.GetString(51087)
                        clientOrderBook = clientOrderBook & ResourceStrings.GetString(51198)
                        clientOrderBook = clientOrderBook & ResourceStrings.GetString(51307)
                        clientOrderBook = clientOrderBook & ResourceStrings.GetString(51307)
                        clientOrderBook = clientOrderBook & ResourceStrings.GetString(51384)
                        clientOrderBook = clientOrderBook & ResourceStrings.GetString(51646)
                        clientOrderBook = clientOrderBook & ResourceStrings.GetString(51737)
                        clientOrderBook = clientOrderBook & ResourceStrings.GetString(51848)
                        clientOrderBook = clientOrderBook & ResourceStrings.GetString(51965)
                        clientOrderBook = clientOrderBook & ResourceStrings.GetString(52127)
                        clientOrderBook = clientOrderBook & ResourceStrings.GetString(52246)
                        clientOrderBook = clientOrderBook & ResourceStrings.GetString(52345)
                        clientOrderBook = clientOrderBook & ResourceStrings.GetString(49756)
                        clientOrderBook = clientOrderBook & ResourceStrings.GetString(49839)
                        clientOrderBook = clientOrderBook & ResourceStrings.GetString(52462)
                        clientOrderBook = clientOrderBook & ResourceStrings.GetString(50082)
                        clientOrderBook = clientOrderBook & ResourceStrings.GetString(52620)
                        clientOrderBook = clientOrderBook & ResourceStrings.GetString(52691)
                        clientOrderBook = clientOrderBook & ResourceStrings.GetString(50276)
                        clientOrderBook = clientOrderBook & ResourceStrings.GetString(50276)
                        clientOrderBook = clientOrderBook & ResourceStrings.GetString(50373)
                        clientOrderBook = clientOrderBook & ResourceStrings.GetString(52808)
                        clientOrderBook = clientOrderBook & ResourceStrings.GetString(53094)
                        clientOrderBook = clientOrderBook & ResourceStrings.GetString(50935)
                        clientOrderBook = clientOrderBook & ResourceStrings.GetString(53221)
                        clientOrderBook = clientOrderBook & ResourceStrings.GetString(53310)
                        clientOrderBook = clientOrderBook & ResourceStrings.GetString(53419)
                        clientOrderBook = clientOrderBook & ResourceStrings.GetString(51307)
                        clientOrderBook = clientOrderBook & ResourceStrings.GetString(51307)
                        clientOrderBook = clientOrderBook & ResourceStrings.GetString(53526)
                        clientOrderBook = clientOrderBook & ResourceStrings.GetString(53780)
                        clientOrderBook = clientOrderBook & ResourceStrings.GetString(53867)
                        clientOrderBook = clientOrderBook & ResourceStrings.GetString(53962)
                        clientOrderBook = clientOrderBook & ResourceStrings.GetString(54049)
                        clientOrderBook = clientOrderBook & ResourceStrings.GetString(54176)
                        clientOrderBook = clientOrderBook & ResourceStrings.GetString(54312)
                        clientOrderBook = clientOrderBook & ResourceStrings.GetString(54409)
                        clientOrderBook = clientOrderBook & ResourceStrings.GetString(54539)
                        clientOrderBook = clientOrderBook & ResourceStrings.GetString(54691)
                        clientOrderBook = clientOrderBook & ResourceStrings.GetString(54818)
                        clientOrderBook = clientOrderBook & ResourceStrings.GetString(54950)
                        clientOrderBook = clientOrderBook & ResourceStrings.GetString(55086)
                        clientOrderBook = clientOrderBook & ResourceStrings.GetString(55218)
                        clientOrderBook = clientOrderBook & ResourceStrings.GetString(55341)
                        ' The transaction date is formatted with a resource format string, and the
                        ' exchange and client codes pass through SqlText before being placed
                        ' between the quoting fragments. The same three filters are spliced in
                        ' again further down, so both parts of this query are restricted to the
                        ' same day, exchange and client.
                        clientOrderBook = clientOrderBook & ResourceStrings.GetString(55468) & TransactionDate.ToString(ResourceStrings.GetString(507)) & ResourceStrings.GetString(55581)
                        clientOrderBook = clientOrderBook & ResourceStrings.GetString(55614) & SqlText(ExchangeCode) & ResourceStrings.GetString(945)
                        clientOrderBook = clientOrderBook & ResourceStrings.GetString(55697) & SqlText(ClientCode) & ResourceStrings.GetString(945)
                        clientOrderBook = clientOrderBook & ResourceStrings.GetString(55784)
                        clientOrderBook = clientOrderBook & ResourceStrings.GetString(55869)
                        clientOrderBook = clientOrderBook & ResourceStrings.GetString(55956)
                        clientOrderBook = clientOrderBook & ResourceStrings.GetString(56045)
                        clientOrderBook = clientOrderBook & ResourceStrings.GetString(56132)
                        clientOrderBook = clientOrderBook & ResourceStrings.GetString(56221)
                        clientOrderBook = clientOrderBook & ResourceStrings.GetString(56264)
                        clientOrderBook = clientOrderBook & ResourceStrings.GetString(56339)
                        clientOrderBook = clientOrderBook & ResourceStrings.GetString(56408)
                        clientOrderBook = clientOrderBook & ResourceStrings.GetString(56485)
                        clientOrderBook = clientOrderBook & ResourceStrings.GetString(56617)
                        clientOrderBook = clientOrderBook & ResourceStrings.GetString(56696)
                        clientOrderBook = clientOrderBook & ResourceStrings.GetString(56777)
                        clientOrderBook = clientOrderBook & ResourceStrings.GetString(56856)
                        clientOrderBook = clientOrderBook & ResourceStrings.GetString(56921)
                        clientOrderBook = clientOrderBook & ResourceStrings.GetString(57067)
                        clientOrderBook = clientOrderBook & ResourceStrings.GetString(57136)
                        clientOrderBook = clientOrderBook & ResourceStrings.GetString(57209)
                        clientOrderBook = clientOrderBook & ResourceStrings.GetString(57318)
                        clientOrderBook = clientOrderBook & ResourceStrings.GetString(57429) & TransactionDate.ToString(ResourceStrings.GetString(507)) & ResourceStrings.GetString(55581)
                        clientOrderBook = clientOrderBook & ResourceStrings.GetString(57486) & SqlText(ExchangeCode) & ResourceStrings.GetString(945)
                        clientOrderBook = clientOrderBook & ResourceStrings.GetString(57587) & SqlText(ClientCode) & ResourceStrings.GetString(945)
                        clientOrderBook = clientOrderBook & ResourceStrings.GetString(57692)

                    Else

                        ' In the other mode the query is built from a separate fragment set, but
                        ' it still filters twice on the same date, exchange code and client code.
                        clientOrderBook = ""
                        clientOrderBook = clientOrderBook & ResourceStrings.GetString(57795)
                        clientOrderBook = clientOrderBook & ResourceStrings.GetString(57983)
                        clientOrderBook = clientOrderBook & ResourceStrings.GetString(58215)
                        clientOrderBook = clientOrderBook & ResourceStrings.GetString(58401)
                        clientOrderBook = clientOrderBook & ResourceStrings.GetString(58512)
                        clientOrderBook = clientOrderBook & ResourceStrings.GetString(58613)
                        clientOrderBook = clientOrderBook & ResourceStrings.GetString(58837)
                        clientOrderBook = clientOrderBook & ResourceStrings.GetString(58932)
                        clientOrderBook = clientOrderBook & ResourceStrings.GetString(59186)
                        clientOrderBook = clientOrderBook & ResourceStrings.GetString(59277)
                        clientOrderBook = clientOrderBook & ResourceStrings.GetString(59449)
                        clientOrderBook = clientOrderBook & ResourceStrings.GetString(59687) & TransactionDate.ToString(ResourceStrings.GetString(507)) & ResourceStrings.GetString(59792) & SqlText(ExchangeCode) & ResourceStrings.GetString(59875)
                        clientOrderBook = clientOrderBook & ResourceStrings.GetString(59880) & SqlText(ClientCode) & ResourceStrings.GetString(945)
                        clientOrderBook = clientOrderBook & ResourceStrings.GetString(59967)
                        clientOrderBook = clientOrderBook & ResourceStrings.GetString(60145)
                        clientOrderBook = clientOrderBook & ResourceStrings.GetString(60188)
                        clientOrderBook = clientOrderBook & ResourceStrings.GetString(60378)
                        clientOrderBook = clientOrderBook & ResourceStrings.GetString(60505)
                        clientOrderBook = clientOrderBook & ResourceStrings.GetString(57209)
                        clientOrderBook = clientOrderBook & ResourceStrings.GetString(60715) & TransactionDate.ToString(ResourceStrings.GetString(507)) & ResourceStrings.GetString(60847)
                        clientOrderBook = clientOrderBook & ResourceStrings.GetString(60888) & SqlText(ExchangeCode) & ResourceStrings.GetString(59875)
                        clientOrderBook = clientOrderBook & ResourceStrings.GetString(60985) & SqlText(ClientCode) & ResourceStrings.GetString(945)
                        clientOrderBook = clientOrderBook & ResourceStrings.GetString(61094)

                    End If

                    ' ErrorMessage is reused from the exchange query. It is read again only as
                    ' this second call's status.
                    OrderBookBO = GetData(clientOrderBook, mLoginId, mPassword, mHash, ErrorMessage)

                    ' Even on a failed status, OrderBookBO is still returned. The caller can only
                    ' tell the difference through ClientExchBillErrorMessage.
                    If Not (Mid(ErrorMessage, ConstantLookup.GetInt32(4832), ConstantLookup.GetInt32(4836)) = ResourceStrings.GetString(1031)) Then
                        ClientExchBillErrorMessage = ErrorMessage
                    End If
                    Return OrderBookBO
                Catch ex As Exception
                    ' Exceptions raised while building or running the main query are converted
                    ' into a prefixed message with a Nothing result. Exceptions from the earlier
                    ' steps are not caught here.
                    ClientExchBillErrorMessage = ResourceStrings.GetString(1036) & ex.Message
                    Return Nothing
                End Try
            End If

        End Function

        ''' <summary>
        ''' The ByRef mCashOrFutures parameter shadows the field of the same name. Inside this
        ''' method the bare name means the caller's variable, and Me.mCashOrFutures means the mode
        ''' that ClientBill stored.
        ''' </summary>
        Public Function ClientBillMobile(ByVal LoginId As String, ByVal Password As String, ByVal DataString As String, ByVal TransactionDate As Date, ByVal LocalOutPutDirectory As String, ByVal CalledFrom As String, ByVal BranchCode As String, ByVal ClientCode As String, ByVal ExchangeCode As String, ByVal NCashOrFutures As Integer, ByVal ComputerName As String, ByRef mCashOrFutures As Integer) As DataTable

            Try
                ' If ClientBill returns Nothing, the first access to OrderBook.Rows throws. The
                ' Catch below then replaces ClientBill's own message with the exception text.
                Dim OrderBook As DataTable = ClientBill(LoginId, Password, DataString, TransactionDate, LocalOutPutDirectory, CalledFrom, BranchCode, ClientCode, ExchangeCode, NCashOrFutures, ComputerName)
                Dim bo As DataTable = New DataTable()
                ' The output layout is four text columns followed by four Double columns. Each
                ' Rows.Add call below supplies values in exactly this order, so any column change
                ' here must be matched in both Add calls.
                bo.Columns.Add(ResourceStrings.GetString(61272), GetType(String))
                bo.Columns.Add(ResourceStrings.GetString(61293), GetType(String))
                bo.Columns.Add(ResourceStrings.GetString(61314), GetType(String))
                bo.Columns.Add(ResourceStrings.GetString(61337), GetType(String))
                bo.Columns.Add(ResourceStrings.GetString(61360), GetType(Double))
                bo.Columns.Add(ResourceStrings.GetString(61385), GetType(Double))
                bo.Columns.Add(ResourceStrings.GetString(61404), GetType(Double))
                bo.Columns.Add(ResourceStrings.GetString(61415), GetType(Double))

                Dim i As Integer
                ' The loop's start, end offset and step all come from ConstantLookup, so the rows
                ' it visits depend on those looked-up values and not just on Rows.Count.
                For i = ConstantLookup.GetInt32(4852) To OrderBook.Rows.Count - ConstantLookup.GetInt32(4856) Step ConstantLookup.GetInt32(5048)
                    Dim TradeVolume As Double
                    Dim OrderBookVolume As Double
                    Dim OrderBookDisclosedVolume As Double
                    Dim OrderBookStopPrice As Double
                    Dim OrderBookPrice As Double
                    Dim OrderBookAvgPrice As Double
                    ' The defaults are reset on every iteration so that values from the previous
                    ' row never leak into a row whose gates below fail.
                    OrderBookStopPrice = ConstantLookup.GetDouble(4860)
                    OrderBookPrice = ConstantLookup.GetDouble(4868)
                    OrderBookAvgPrice = ConstantLookup.GetDouble(4876)
                    TradeVolume = ConstantLookup.GetDouble(4884)
                    OrderBookVolume = ConstantLookup.GetDouble(4892)
                    OrderBookDisclosedVolume = ConstantLookup.GetDouble(4900)
                    ' The volume figures are read only when the volume column, parsed with Val,
                    ' differs from a looked-up value. Volume and traded volume are scaled by
                    ' looked-up multipliers, while the disclosed volume is copied as is.
                    If Not (Val(OrderBook.Rows(i)(ResourceStrings.GetString(61430)).ToString()) = ConstantLookup.GetDouble(4908)) Then
                        OrderBookVolume = CDbl(OrderBook.Rows(i)(ResourceStrings.GetString(61430)) * ConstantLookup.GetInt32(4920))
                        TradeVolume = CDbl(OrderBook.Rows(i)(ResourceStrings.GetString(61445)) * ConstantLookup.GetInt32(4924))
                        OrderBookDisclosedVolume = CDbl(OrderBook.Rows(i)(ResourceStrings.GetString(61466)))
                    End If

                    ' The price, stop price and average price are taken together under one gate on
                    ' the price column, parsed with Val.
                    If Not (Val(OrderBook.Rows(i)(ResourceStrings.GetString(61489)).ToString()) = ConstantLookup.GetDouble(4928)) Then
                        OrderBookPrice = CDbl(OrderBook.Rows(i)(ResourceStrings.GetString(61489)))
                        OrderBookStopPrice = CDbl(OrderBook.Rows(i)(ResourceStrings.GetString(61504)))
                        OrderBookAvgPrice = CDbl(OrderBook.Rows(i)(ResourceStrings.GetString(61525)))
                    End If

                    Dim OrderString As String = String.Empty
                    Dim BuyOrSell As String = String.Empty
                    Dim TransDelndAmount As Double = ConstantLookup.GetDouble(4940)
                    ' The caller's ByRef variable receives the stored mode on every row. An empty
                    ' OrderBook therefore leaves the caller's value unchanged.
                    mCashOrFutures = Me.mCashOrFutures
                    ' The order string, buy/sell flag and amount are read only in one mode. In the
                    ' other mode they stay empty or at their default, because those columns come
                    ' from the other query shape.
                    If Me.mCashOrFutures = ConstantLookup.GetInt32(4948) Then
                        OrderString = CStr(OrderBook.Rows(i)(ResourceStrings.GetString(61546)))
                        BuyOrSell = CStr(OrderBook.Rows(i)(ResourceStrings.GetString(61569)))
                        TransDelndAmount = CDbl(OrderBook.Rows(i)(ResourceStrings.GetString(61576)))
                    End If

                    ' A source row can yield two output rows. This one carries volume, disclosed
                    ' volume and traded volume in the last three Double columns.
                    If Not (OrderBookVolume = ConstantLookup.GetDouble(4952)) Then
                        bo.Rows.Add(OrderBook.Rows(i)(ResourceStrings.GetString(61601)).ToString(), OrderBook.Rows(i)(ResourceStrings.GetString(61622)).ToString(), OrderString, BuyOrSell, TransDelndAmount, OrderBookVolume, OrderBookDisclosedVolume, TradeVolume)
                    End If

                    ' This second row reuses the same four leading values, but its Double columns
                    ' hold price, average price and stop price. Readers must therefore tell the
                    ' two kinds apart by content, since the columns are shared.
                    If Not (OrderBookPrice = ConstantLookup.GetDouble(5000)) Then
                        bo.Rows.Add(OrderBook.Rows(i)(ResourceStrings.GetString(61601)).ToString(), OrderBook.Rows(i)(ResourceStrings.GetString(61622)).ToString(), OrderString, BuyOrSell, TransDelndAmount, OrderBookPrice, OrderBookAvgPrice, OrderBookStopPrice)
                    End If
                Next i

                Return bo
            Catch ex As Exception
                ' Any exception, including one from a Nothing OrderBook or a failed CDbl on a row
                ' value, ends the whole call. Rows already added to bo are discarded.
                ClientExchBillErrorMessage = ResourceStrings.GetString(1036) & ex.Message
                Return Nothing
            End Try

        End Function

        ''' <summary>
        ''' Doubles each single quote so the value can sit inside a quoted SQL literal. For example,
        ''' AB'C becomes AB''C, which the database reads back as AB'C.
        ''' </summary>
        Private Shared Function SqlText(ByVal value As String) As String
            Return Replace(value, "'", "''")
        End Function

    End Class

End Namespace
