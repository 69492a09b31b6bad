' Replays yearly asset-class returns for a market simulation by reading parallel return arrays at
' one shared period cursor. InitializeMarketSimulationParameters clears the index pool and sets up
' the first trial. SetNextMarketSimulationTrialParameters then starts each later trial one period
' after the previous trial's start. SetNextYearMarketSimulationParameters moves the cursor forward
' one period per simulated year, wrapping past MaxIndex. GetMarketSimulationROI returns the
' current period's return for an account's asset class, so the cursor must be positioned before it
' is called.
Imports System.Math

Module MarketSimulation

    Public Const SP500Name = "S&P 500 (US Stocks)"
    Public Const EAFEName = "EAFE (Foreign Stocks)"
    Public Const Bond10YrName = "Bonds (10-Yr Treasury Notes)"
    Public Const GSCIName = "GSCI (Commodities)"
    Public Const NAREITName = "NAREIT (Real Estate)"
    Public Const CashName = "Cash (Money Market)"
    Public Const CustomRateName = "Custom (Enter Rates Above)"

    Public AssetClassNames() As String

    Public MarketSimulationAssetClassNames() As String = New String() {SP500Name, EAFEName, Bond10YrName, GSCIName, NAREITName, CashName}
    ''' <summary>
    ''' Unlike the market list, this list has no foreign-stock, commodity or real-estate entries but
    ''' adds the custom-rate entry.
    ''' </summary>
    Public DecisionRulesAssetClassNames() As String = New String() {SP500Name, Bond10YrName, CashName, CustomRateName}

    ''' <summary>
    ''' Shared period cursor into every return array; the two Set routines write it and
    ''' GetMarketSimulationROI reads it.
    ''' </summary>
    Private CurrentIndex As Integer
    Private testCurrentIndex As Integer
    ''' <summary>
    ''' Period where the next trial begins; it is bumped after each trial so consecutive trials
    ''' start at consecutive periods.
    ''' </summary>
    Private StartTrialIndex As Integer

    Private SPYearlyPerformance() As Decimal = {0.1682D, 0.1037D, 0.1102D, -0.0807D, 0.4233D, 0.2624D,
    -0.0219D, -0.1362D, 0.3183D, 0.0676D, -0.0402D, 0.1988D, -0.1181D, 0.1868D, 0.1298D, 0.0906D,
    -0.1298D, 0.2009D, 0.0655D, -0.1145D, 0.001D, 0.1028D, 0.1563D, -0.171D, -0.2956D, 0.3113D,
    0.1914D, -0.1136D, -0.0032D, 0.1249D, 0.2576D, -0.1003D, 0.1512D, 0.1723D, 0.0141D, 0.2638D,
    0.1532D, 0.0259D, 0.1241D, 0.2725D, -0.0658D, 0.2635D, 0.0447D, 0.0703D, -0.0147D, 0.3411D,
    0.2027D, 0.3102D, 0.2667D, 0.1951D, -0.1014D, -0.1304D, -0.2337D, 0.2639D, 0.09D, 0.0301D,
    0.128D, 0.0381D}

    ''' <summary>
    ''' Returns are fractions, e.g. 0.1899 is 18.99%. SP500, EAFE, Bond10Yr, GSCI and NAREIT are all
    ''' read at the same CurrentIndex, so one index selects the same period for every asset class.
    ''' </summary>
    Private SP500() As Decimal = {0.1899D, -0.1469D, -0.2647D, 0.3723D, 0.2393D, -0.0716D, 0.0657D,
               0.1861D, 0.325D, -0.0492D, 0.2155D, 0.2256D, 0.0627D, 0.3173D, 0.1867D, 0.0525D, 0.1661D, 0.3169D, -0.031D,
               0.3046D, 0.0762D, 0.1008D, 0.0132D, 0.3758D, 0.2296D, 0.3336D, 0.2858D,
               0.2104D, -0.091D, -0.1189D, -0.221D, 0.2868D, 0.1088D, 0.0491D, 0.158D, 0.055D}

    Private EAFE() As Decimal = {0.376D, -0.1417D, -0.2215D, 0.371D, 0.0374D, 0.1942D, 0.343D, 0.0618D,
    0.2443D, -0.0103D, -0.0086D, 0.2461D, 0.0786D, 0.5672D, 0.6994D, 0.2493D, 0.2859D,
    0.108D, -0.232D, 0.125D, -0.1185D, 0.3294D, 0.0806D, 0.1155D, 0.0636D, 0.0206D,
    0.2033D, 0.273D, -0.1396D, -0.2121D, -0.1566D, 0.3917D, 0.207D, 0.1402D, 0.2686D,
    0.1157D}

    Private Bond10Yr() As Decimal = {0.0239D, 0.033D, 0.04D, 0.0552D, 0.1556D, 0.0038D,
    -0.0126D, 0.0126D, -0.0248D, 0.0404D, 0.4428D, 0.0129D, 0.1529D, 0.3227D, 0.2239D, -0.0303D, 0.0684D, 0.1854D,
    0.0774D, 0.1936D, 0.0734D, 0.1306D, -0.0732D, 0.2594D, 0.0013D, 0.1202D, 0.1445D,
    -0.0751D, 0.1722D, 0.0551D, 0.1515D, 0.0054D, 0.0459D, 0.0316D, 0.0236D, 0.1017D
    }

    Private GSCI() As Decimal = {0.4243D, 0.7496D, 0.3951D, -0.1722D, -0.1192D, 0.1037D, 0.3161D, 0.3381D, 0.1108D, -0.2301D, 0.1156D, 0.1626D,
                     0.0105D, 0.1001D, 0.0204D, 0.2377D, 0.2793D, 0.3828D, 0.2908D, -0.0613D, 0.0442D, -0.1233D, 0.0534D, 0.2024D, 0.3396D, -0.1407D, -0.3575D, 0.4092D, 0.4974D, -0.3193D, 0.3207D, 0.2072D, 0.1728D, 0.2555D, -0.1504D, 0.3384D}

    Private NAREIT() As Decimal = {0.1119D, -0.2722D, -0.4223D, 0.3634D, 0.4897D, 0.1908D, -0.0164D, 0.3053D, 0.2802D, 0.0858D, 0.3164D, 0.2547D, 0.1482D, 0.0592D, 0.1918D, -0.1067D,
    0.1136D, -0.0181D, -0.1735D, 0.3568D, 0.1218D, 0.1855D, 0.0081D, 0.1831D, 0.3575D, 0.1886D, -0.1882D, -0.0648D, 0.2589D, 0.155D, 0.0522D, 0.3847D, 0.3041D, 0.0829D, 0.3435D, -0.1783D}

    Private SP500Variance As Decimal = 0.0282D
    Private EAFEVariance As Decimal = 0.0456D
    Private Bond10YrVariance As Decimal = 0.0117D
    Private GSCIVariance As Decimal = 0.0588D
    Private NAREITVariance As Decimal = 0.0413D

    Private SP500Average As Decimal = 0.1254D
    Private EAFEAverage As Decimal = 0.1377D
    Private Bond10YrAverage As Decimal = 0.0874D
    Private GSCIAverage As Decimal = 0.1446D
    Private NAREITAverage As Decimal = 0.1237D

    ''' <summary>
    ''' Cursors wrap once they pass this value, so only entries 0 through 11 of each return array
    ''' are ever read.
    ''' </summary>
    Private MaxIndex As Integer = 11
    ''' <summary>
    ''' The pool's contents are never read; it only serves as a marker. When it is empty, the next
    ''' trial setup refills it and resets the start period.
    ''' </summary>
    Private AvailableIndexes As New List(Of Integer)

    Public Sub InitializeMarketSimulationParameters()
        AvailableIndexes.Clear()
        SetNextMarketSimulationTrialParameters()
    End Sub

    ''' <summary>
    ''' Trace after initialization: the pool is empty, so it is filled and the trial gets
    ''' CurrentIndex 1 and StartTrialIndex 2. The next trials get 2, 3, and so on up to 11. When
    ''' StartTrialIndex reaches 12, the following trial wraps to 0.
    ''' </summary>
    Public Sub SetNextMarketSimulationTrialParameters()
        'for each trial, go through periods in order
        If AvailableIndexes.Count = 0 Then
            For i_index = 0 To MaxIndex
                AvailableIndexes.Add(i_index)
            Next
            StartTrialIndex = Rand(0, AvailableIndexes.Count - 1)
            StartTrialIndex = 1
        End If
        If StartTrialIndex > MaxIndex Then StartTrialIndex = 0
        CurrentIndex = StartTrialIndex
        StartTrialIndex += 1
    End Sub

    ''' <summary>
    ''' Call once per simulated year within a trial, e.g. a cursor at 11 becomes 12 and then wraps
    ''' to 0.
    ''' </summary>
    Public Sub SetNextYearMarketSimulationParameters()
        CurrentIndex += 1
        If CurrentIndex > MaxIndex Then CurrentIndex = 0
    End Sub

    Public Function GetMarketSimulationCOLA(ByVal ThisYearCola As Decimal) As Decimal
        ' Passes this year's rate and the configured COLAsd to Normal_Distribution and rounds the
        ' draw to three decimals.
        Return Round(Normal_Distribution(ThisYearCola, ObjectRoutines.Parameters.COLAsd, 2147483647, 2147483647), 3)
    End Function

    Public Function GetMarketSimulationROI(ByVal CurrentYear As Integer, ByVal AcctObject As PlanItem) As Decimal
        With AcctObject
            Dim ROIForThisAccount As Decimal = .ROIForThisAccount
            Dim SDForThisAccount As Decimal = .SpecificSDForThisAccountROI
            ' The account's asset-class name picks which return array is read at the current
            ' period; returns are rounded to three decimals.
            Select Case .MarketSimulationAssetClassName
                Case SP500Name
                    GetMarketSimulationROI = Round(SP500(CurrentIndex), 3)
                Case EAFEName
                    GetMarketSimulationROI = Round(EAFE(CurrentIndex), 3)
                Case Bond10YrName
                    GetMarketSimulationROI = Round(Bond10Yr(CurrentIndex), 3)
                Case GSCIName
                    GetMarketSimulationROI = Round(GSCI(CurrentIndex), 3)
                Case NAREITName
                    GetMarketSimulationROI = Round(NAREIT(CurrentIndex), 3)
                Case CashName
                    ' Cash earns a flat 3% whatever the period.
                    GetMarketSimulationROI = 0.03D
                ' Any name not matched above, including an empty one, takes the S&P 500 return for
                ' the period.
                Case Else ' this would be a set accumulation like 401K or Traditional that uses SP500
                    GetMarketSimulationROI = Round(SP500(CurrentIndex), 3)
            End Select
        End With
    End Function

End Module
