''' <summary>
''' Holds one dated row of stock data (prices, volume, dividend details, estimates and rating
''' fields) and returns any of them by numeric field id through getField. For money fields, getField
''' calls ToConvert and, when it says yes, passes the value through Convert, which multiplies by
''' CurrConv. Estimate ids are read from EstimatesData using the id text as key, so that collection
''' must be filled before those ids are requested. Unknown ids and any error trapped by getField's
''' handler return -1.
''' </summary>
Public Class ClsStockItem
    Public CloseDate As Date
    Public OpenPrice, HighPrice, LowPrice, MarketCap, ClosePrice As Double
    Public TotVol As Int64
    Public Dividend As Double
    Public SubSection As String
    Public ExpirationDate As Date
    Public UnadjustmentTaxCredit As Double
    Public PaymentNumber As Double
    ''' <summary>
    ''' Unlike Dividend and UnadjustmentTaxCredit, Gross and PaymentNumber are returned as stored,
    ''' never converted.
    ''' </summary>
    Public Gross As Double
    Public Tax As String
    Public curr As String

    ''' <summary>
    ''' Keyed by field id as text, for example "24"; getField reads it for ids 20, 21 and 22 to 45.
    ''' </summary>
    Public EstimatesData As Collection

    Public AdjFactor As Double
    ''' <summary>
    ''' Multiplier used by Convert; 0 and -1 both mean no usable rate.
    ''' </summary>
    Public CurrConv As Double

    Public CR As String
    Public CRDate As Date
    Public CW As String
    Public CWDate As Date
    Public Outlook
    Public OutlookDate As Date
    Public LTR As String
    Public LTRDate As Date
    Public str As String
    Public STRDate As Date

    Public Curr_To_USD_Rate As Double

    ''' <summary>
    ''' Conversion is on for every CurrencyToDisplay value except exactly "LOCAL".
    ''' </summary>
    Public Function ToConvert(TSOption As ClsTSOPtion) As Boolean
        ToConvert = True
        If TSOption.CurrencyToDisplay = "LOCAL" Then
            ToConvert = False
        End If
    End Function
    ''' <summary>
    ''' With no usable rate the result is the text "#Err Rate", not a number, so callers can get a
    ''' string for a numeric field. For example, val 10 with CurrConv 1.5 gives 15.
    ''' </summary>
    Public Function Convert(val As Double)
        If CurrConv = -1 Or CurrConv = 0 Then
            Convert = "#Err Rate"
        Else
            Convert = val * CurrConv

        End If
    End Function
    Public Function getField(TSOption As ClsTSOPtion, id As Integer)
        getField = -1
        ' Each branch assigns getField once as its last step, so an error jumping to L0 leaves the
        ' -1 set above.
        On Error GoTo L0

        If id = 1 Then 'date
            getField = CloseDate
        ElseIf id = 2 Then 'open
            If (Not ToConvert(TSOption)) Then
                getField = OpenPrice
            Else
                getField = Convert(OpenPrice)
            End If
        ElseIf id = 3 Then 'high
            If (Not ToConvert(TSOption)) Then
                getField = HighPrice
            Else
                getField = Convert(HighPrice)
            End If
        ElseIf id = 4 Then 'low
            If (Not ToConvert(TSOption)) Then
                getField = LowPrice
            Else
                getField = Convert(LowPrice)
            End If
        ElseIf id = 5 Then 'mkt cap
            If (Not ToConvert(TSOption)) Then
                getField = MarketCap
            Else
                getField = Convert(MarketCap)
            End If
        ElseIf id = 6 Then 'close
            If (Not ToConvert(TSOption)) Then
                getField = ClosePrice
            Else
                getField = Convert(ClosePrice)
            End If
        ElseIf id = 10 Then 'Dividend
            If (Not ToConvert(TSOption)) Then
                getField = Dividend
            Else
                getField = Convert(Dividend)
            End If
        ElseIf id = 11 Then 'Sub Section
            getField = SubSection
        ElseIf id = 17 Then 'Curr
            getField = curr
        ElseIf id = 12 Then 'Ex Date
            getField = ExpirationDate
        ElseIf id = 13 Then 'Unadjusted Tax
            If (Not ToConvert(TSOption)) Then
                getField = UnadjustmentTaxCredit
            Else
                getField = Convert(UnadjustmentTaxCredit)
            End If
        ElseIf id = 14 Then 'Pay No
            getField = PaymentNumber
        ElseIf id = 15 Then 'Gross
            getField = Gross
        ElseIf id = 16 Then 'Tax
            getField = Tax
        ElseIf id = 7 Then 'vol
            getField = TotVol
        ElseIf id = 8 Then 'adj factor
            getField = AdjFactor
        ElseIf id = 9 Then 'Curr Conv
            getField = CurrConv
        ElseIf (id >= 32 And id <= 45) Or id = 20 Or id = 21 Then
            getField = EstimatesData(id & "")
        ElseIf id >= 22 And id <= 31 Then 'Forecast
            ' A failed lookup here is skipped, leaving -1. Id 24 is always returned unconverted.
            On Error Resume Next
            If (Not ToConvert(TSOption) Or id = 24) Then
                getField = EstimatesData(id & "")
            Else
                getField = Convert(EstimatesData(id & ""))
            End If
            ' Turns off all error handling, so an error later in this call is no longer caught by
            ' L0.
            On Error GoTo 0
        elseif id=46 then 'CR
            getField = CR
        elseif id=47 then 'CR DATE
            getField = CRDate
        elseif id=48 then 'CW
            getField = CW
        elseif id=49 then 'CW DATE
            getField = CWDate
        elseif id=50 then 'OUTLOOK
            getField = Outlook
        elseif id=51 then 'OUTLOOK DATE
            getField = OutlookDate
        elseif id=52 then 'LTR
            getField = LTR
        elseif id=53 then 'LTR DATE
            getField = LTRDate
        elseif id=54 then 'STR
            getField = str
        elseif id=55 then 'STR DATE
            getField = STRDate
        elseif id=56 then 'CURR TO USD RATE
            getField = Curr_To_USD_Rate
        else
            getField = -1
        End If

        Exit Function
' Reached only through an error; the function returns whatever getField already holds.
L0:
    End Function
End Class
