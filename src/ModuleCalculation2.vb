' Routes one transaction on a plan item to the calculation routine for its kind (annuity, account,
' insurance, IRA or pension) and returns that routine's amount. All arguments are passed through
' unchanged, including the two payout totals, which are held by reference. Any caught error is
' reported in a message box and sets Globals.CalculationCancelled, so failures reach the caller
' through that flag rather than as exceptions.
Partial Friend Module ModuleCalculation2

    ''' <summary>
    ''' Do one account transaction
    ''' </summary>
    ''' <param name="myObject">Reference to object in question</param>
    ''' <param name="TransCode">Account transaction being performed</param>
    ''' <param name="CurrentYear">Calendar year in question</param>
    ''' <param name="CurrentPayOutBalance">Accumulated payout balance for this year</param>
    ''' <param name="CurrentPayOutTarget">Accumulated payout target for this year</param>
    ''' <param name="TransferInAmount">Amount transferred in</param>
    ''' <param name="SwitchToReturnWithAmount">Switching to a Return With Amount for account</param>
    ''' <returns>Amount of transaction</returns>
    Friend Function DoOneAccountTransaction(ByRef myObject As PlanItem, ByVal TransCode As Integer,
                                           ByVal CurrentYear As Integer,
                                           ByRef CurrentPayOutBalance As Decimal,
                                           ByRef CurrentPayOutTarget As Decimal,
                                           Optional ByVal TransferInAmount As Decimal = 0D,
                                           Optional ByVal SwitchToReturnWithAmount As Boolean = False) As Decimal
        Try
            ' The function's return variable starts at 0D. So an ObjectType matching none of these
            ' five strings, or a handler that throws before the assignment, yields zero.
            Select Case myObject.ObjectType

                Case "annuity" ' Annuities
                    ' CurrentPayOutBalance and CurrentPayOutTarget are passed on from this
                    ' function's own ByRef parameters. Any update the handler makes to them can
                    ' therefore reach this function's caller, the same way in every branch.
                    DoOneAccountTransaction = AnnuityAcctCalc(myObject, TransCode, CurrentYear,
                                                              CurrentPayOutBalance, CurrentPayOutTarget,
                                                              TransferInAmount, SwitchToReturnWithAmount)

                Case "account" ' General Accounts
                    DoOneAccountTransaction = AssetAcctCalc(myObject, TransCode, CurrentYear,
                                                            CurrentPayOutBalance, CurrentPayOutTarget,
                                                            TransferInAmount, SwitchToReturnWithAmount)

                Case "insurance" ' Insurance Accounts
                    DoOneAccountTransaction = InsuranceAcctCalc(myObject, TransCode, CurrentYear,
                                                            CurrentPayOutBalance, CurrentPayOutTarget,
                                                            TransferInAmount, SwitchToReturnWithAmount)

                Case "ira" ' IRA Accounts
                    DoOneAccountTransaction = IraAcctCalc(myObject, TransCode, CurrentYear,
                                                            CurrentPayOutBalance, CurrentPayOutTarget,
                                                            TransferInAmount, SwitchToReturnWithAmount)

                Case "pension" ' Pensions
                    DoOneAccountTransaction = PensionAcctCalc(myObject, TransCode, CurrentYear,
                                                              CurrentPayOutBalance, CurrentPayOutTarget,
                                                              TransferInAmount, SwitchToReturnWithAmount)

            End Select
        Catch myException As ForecasterException
            ' The inner exception's message, when present, goes above the outer one. For example,
            ' inner "X" and outer "Y" display as "X", a new line, then "Y".
            Dim tmpString As String = myException.Message
            If myException.InnerException IsNot Nothing Then
                tmpString = myException.InnerException.Message & vbNewLine & tmpString
            End If
            ShowMsgBox(tmpString, MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
            Globals.CalculationCancelled = True
        Catch ex As ApplicationException
            ' Catch blocks are matched in order. This handler and the one below publish the
            ' exception before showing it; the first handler only shows a message.
            ExceptionManager.Publish(ex)
            ' The trailing "1." or "2." tells which catch block produced the message.
            ShowMsgBox(ex.Message & vbNewLine & vbNewLine & "1. DoOneAccountTransaction.", MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
            Globals.CalculationCancelled = True
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            ShowMsgBox(ex.Message & vbNewLine & vbNewLine & "2. DoOneAccountTransaction.", MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
            ' The flag is set in every catch block, so callers that check it after this call learn
            ' of a failure even though the returned amount is just zero.
            Globals.CalculationCancelled = True
        End Try
    End Function

End Module
