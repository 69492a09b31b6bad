Option Strict Off
Option Explicit On 

Imports System

Module ModuleNormalDistribution

    ''' <summary>
    ''' RandomObject is seeded only through RandomObjectSeed and read only by RandomNumber.
    ''' Normal_Distribution, gauss and Rand draw from the VB Rnd stream instead.
    ''' </summary>
    Dim RandomObject As Random

    Function GetRandomizedDecisionRulesROI(ByVal AcctObject As PlanItem) As Decimal
        With AcctObject
            ' The account's own deviation is used only when both the specific deviation and the
            ' specific ROI are non-negative. Otherwise the global Parameters.ROIsd applies, and
            ' the mean is ROIForThisAccount in both cases.
            If .SpecificSDForThisAccountROI >= 0 AndAlso .SpecificROIForThisAccount >= 0 Then
                GetRandomizedDecisionRulesROI = CDec(Normal_Distribution(.ROIForThisAccount, .SpecificSDForThisAccountROI))
            Else
                GetRandomizedDecisionRulesROI = CDec(Normal_Distribution(.ROIForThisAccount, Parameters.ROIsd))
            End If
        End With

    End Function

    ''' <summary>
    ''' With ColaOnly set, ThisYearCola is returned unchanged. The five cash-flow items are varied
    ''' around TheRate as inflation, and every other item is varied as a return rate.
    ''' </summary>
    Function GetRandomizedRate(ByVal CurrentYear As Integer, ByVal Item As String, ByVal TheRate As Decimal, Optional ByVal ColaOnly As Boolean = False) As Decimal
        Dim MsgLetter As Object = ""
        Dim MsgPeriod As Object = ""
        Dim COLA As Decimal
        Dim roi As Decimal

        If ColaOnly Then
            MsgLetter += CStr(CurrentYear) & " AdjustedCola= " & FormatPercent(ThisYearCola) & "                          Log for plan's Cola only"
            GetRandomizedRate = ThisYearCola
        ElseIf Item = "Transfers" Or Item = "Deposits" Or Item = "Costs" Or Item = "Withdrawals" Or Item = "Pensions" Then
            If MonteCarloRateChangeYearly Then
                MsgPeriod = ", each year"
                ' In yearly mode a fresh normal draw is taken on every call. In per-trial mode
                ' TheRate is scaled by the trial's factor instead: 0.03 × 1.1 = 0.033, and
                ' Math.Round keeps three decimals.
                COLA = CDec(Math.Round(Normal_Distribution(TheRate, Parameters.COLAsd), 3))
            Else
                MsgPeriod = ", each trial"
                COLA = CDec(Math.Round(TheRate * MonteCarloColaAdjustment, 3))
            End If
            MsgLetter += CStr(CurrentYear) & " AdjustedCola= " & FormatPercent(ThisYearCola) & ", RandomizedInflationIndex= " & FormatPercent(COLA) & ", " & Item
            GetRandomizedRate = COLA
        Else
            If MonteCarloRateChangeYearly Then
                MsgPeriod = ", each year"
                roi = CDec(Math.Round(Normal_Distribution(TheRate, Parameters.ROIsd), 3))
            Else
                MsgPeriod = ", each trial"
                roi = CDec(Math.Round(TheRate * MonteCarloRoiAdjustment, 3))
            End If
            MsgLetter += CStr(CurrentYear) & " AdjustedCola= " & FormatPercent(ThisYearCola) & ", RandomizedRoiRate= " & FormatPercent(roi) & ", " & Item
            GetRandomizedRate = roi
        End If

        ' The message is written only when Monte Carlo logging is on and InDevEnv returns True.
        If MonteCarloLogActive Then
            If InDevEnv() Then
                WriteErrorLog(MsgLetter + MsgPeriod)
            End If
        End If

    End Function

    Sub SeedRandomNumbers()
        Randomize()
    End Sub

    ''' <summary>
    ''' Calling Rnd with a negative argument before Randomize makes Rnd repeat the same sequence for
    ''' the same number. RandomObject is reseeded with the same integer, so both streams are
    ''' reproducible per trial.
    ''' </summary>
    Sub SeedRandomNumbers(ByVal Number As Single)
        ' For invidual trials:
        If Number >= 0 Then
            Rnd(-Number)
            Randomize(Number)
            RandomObjectSeed(CInt(Number))
        Else
            Rnd(Number)
            Randomize(CDbl(Number))
            ' A negative Number seeds RandomObject with its absolute value.
            RandomObjectSeed(CInt(-Number))
        End If

    End Sub

    ''' <summary>
    ''' A zero mean always yields 0, and a non-positive deviation yields the mean. A limit at its
    ''' default of 2147483647 means no bound; otherwise draws beyond a limit are discarded and
    ''' redrawn. For example, with mean 0.05, sd 0.1 and RightLimit 0.2, a draw of 0.25 is redrawn.
    ''' </summary>
    Function Normal_Distribution(ByVal MeanX As Double, ByVal SdX As Double, Optional ByVal leftLimit As Double = 2.147483647E+09, Optional ByVal RightLimit As Double = 2.147483647E+09) As Double
        Dim YY As Double

        If MeanX = 0 Then
            Normal_Distribution = 0
        ElseIf SdX <= 0 Then
            Normal_Distribution = MeanX
        Else

            Do
                YY = (gauss() * SdX) + MeanX

                If RightLimit < 2147483647 Then
                    If RightLimit < YY Then
                        Continue Do
                    End If
                End If
                If Not (leftLimit < 2147483647) OrElse Not (YY < leftLimit) Then
                    Exit Do
                End If
            Loop
            Normal_Distribution = YY
        End If

    End Function


    ''' <summary>
    ''' A point is picked in the square [-1,1)² until it falls inside the unit circle (s &lt; 1).
    ''' Scaling v2 by sqrt(-2 ln s / s) turns it into a standard normal deviate, and the second
    ''' deviate the method offers is discarded.
    ''' </summary>
    Function gauss() As Double
        Dim v1, v2, s As Double

        Do
            v1 = (2 * Rnd()) - 1
            v2 = (2 * Rnd()) - 1
            s = v1 ^ 2 + v2 ^ 2
        Loop While s >= 1

        gauss = v2 * Math.Sqrt(-2 * Math.Log(s) / s)
    End Function


    'Create a random integer between a low value and a high value.
    Function Rand(ByVal Low As Integer, ByVal High As Integer) As Integer
        ' For Low 1 and High 6, Rnd in [0,1) times 6, floored, gives 0..5, and adding Low gives
        ' 1..6.
        Rand = CInt(Math.Floor((High - Low + 1) * Rnd()) + Low)
    End Function

    ' Set the seed for the random number generator.
    Sub RandomObjectSeed(ByVal Seed As Integer)
        RandomObject = New Random(Seed)
    End Sub

    Function RandomNumber() As Double
        ' If RandomObjectSeed was never called, the generator is created with a default,
        ' time-based seed.
        If RandomObject Is Nothing Then
            RandomObject = New Random
        End If
        RandomNumber = RandomObject.NextDouble()
        Exit Function
    End Function


End Module
