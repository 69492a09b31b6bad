''' <summary>
''' Supplies the tax rates and exemption amounts a forecast uses, starting from the module-level
''' defaults below and overriding them per year from the merged parameter-change dictionary or from
''' per-item yearly parameter data. The Get lookups take a year's value only when it is zero or
''' more, so a negative entry keeps the default. DetermineEffectiveDeathTaxes calls those lookups in
''' the year after a spouse dies. It turns the unified credit exemption, the credit used by gifts
''' and any portable credit into an excess estate tax and an effective rate, and stores them on that
''' spouse's DeathTaxData; GetEstateTaxAmount later applies that stored rate. The Get functions that
''' catch errors publish them and show a message box, and then return Decimal's default of zero
''' because their result was never assigned.
''' </summary>
Module ModuleTaxData

  Public EarlyWithdrawalPenaltyTax As Decimal = 0.1@
  Public SocialSecurityInclude1 As Decimal = 0.5@
  Public SocialSecurityInclude2 As Decimal = 0.85@
  ''' <summary>
  ''' No initializer, so both thresholds stay 0 until SetSSTaxData has run.
  ''' </summary>
  Public SocialSecurityThreshold1 As Decimal
  Public SocialSecurityThreshold2 As Decimal
  ''' <summary>
  ''' Fallback values, used when a year has no parameter entry or its entry is negative.
  ''' </summary>
  Public CapitalGainsTax As Decimal = 0.2@
  Public EstateTaxRate As Decimal = 0.4@
  Public GiftTaxRate As Decimal = 0.55@
  Public YearlyGiftLimit As Decimal = 14000
  Public LifeTimeGiftExclusion As Decimal = 5450000
  Public EstateTaxExemption As Decimal = 5450000
  Public UnifiedCreditTaxExemption As Decimal = 5450000

  ''' <summary>
  ''' Copies a default into Parameters only where the field is exactly 0, so a nonzero value set
  ''' earlier survives, but a deliberate 0 cannot be told from an unset field and is replaced.
  ''' </summary>
  Public Sub SetDefaultTaxLawData(Optional ByVal CurrentYear As Integer = 0)
    ' These are default or initial values defined above - so you can't modify or detect if changed by parmchange records.

    If Parameters.CapitalGainsTax = 0 Then
      Parameters.CapitalGainsTax = ModuleTaxData.CapitalGainsTax
    End If
    If Parameters.IndividualYearlyGiftTaxExclusion = 0 Then
      Parameters.IndividualYearlyGiftTaxExclusion = ModuleTaxData.YearlyGiftLimit
    End If
    If Parameters.UnifiedCreditTaxExemption = 0 Then
      Parameters.UnifiedCreditTaxExemption = ModuleTaxData.UnifiedCreditTaxExemption
    End If
    If Parameters.ExcessEstateTaxRate = 0 Then
      Parameters.ExcessEstateTaxRate = ModuleTaxData.EstateTaxRate
    End If
    If Parameters.ExcessGiftTaxRate = 0 Then
      Parameters.ExcessGiftTaxRate = ModuleTaxData.GiftTaxRate
    End If
  End Sub
  ''' <summary>
  ''' Chooses the threshold pair from the number of principals that CountPrincipals(True) reports:
  ''' exactly 2 gives 32000/44000, and any other count, including 0, gives 25000/34000.
  ''' </summary>
  Public Sub SetSSTaxData(Optional ByVal CurrentYear As Integer = 0, Optional ByVal LogEstateEntry As Boolean = False)

    If CountPrincipals(True) = 2 Then
      SocialSecurityThreshold1 = 32000
      SocialSecurityThreshold2 = 44000
    Else
      SocialSecurityThreshold1 = 25000
      SocialSecurityThreshold2 = 34000
    End If

  End Sub
  ''' <summary>
  ''' Returns the module default unless the merged dictionary has an entry for CurrentYear whose
  ''' value is 0 or more; 0 is a valid override. For example, with the default 5,450,000 an entry of
  ''' 6,000,000 returns 6,000,000, and an entry of -1 returns 5,450,000.
  ''' </summary>
  Public Function GetUnifiedCreditTaxExemption(ByVal CurrentYear As Integer) As Decimal  'same for gift or estate
    Try

      Dim amount As Decimal = UnifiedCreditTaxExemption
      Dim paramchangedictionary As Dictionary(Of Integer, ParmChange) = Parameters.MergedParamChangeDictionary
      With paramchangedictionary
        ' This check only halts under the development environment; it does not change the result,
        ' which falls through to the default.
        If paramchangedictionary Is Nothing OrElse .Count = 0 OrElse (Not .ContainsKey(CurrentYear)) Then
          If InDevEnv() Then : Stop : End If
        End If
        ' AndAlso short-circuits, so .Item is reached only after the Nothing, empty and
        ' missing-key cases are ruled out.
        If paramchangedictionary IsNot Nothing AndAlso .Count > 0 AndAlso .ContainsKey(CurrentYear) AndAlso .Item(CurrentYear).UnifiedCreditTaxExemption >= 0 Then
          amount = .Item(CurrentYear).UnifiedCreditTaxExemption
        End If
      End With
      GetUnifiedCreditTaxExemption = amount
    Catch ex As Exception
      ExceptionManager.Publish(ex)
      MyMsgBox(ex.Message + vbCrLf + vbCrLf + "1. GetUnifiedCreditTaxExemptiont", MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
    End Try
  End Function
  ''' <summary>
  ''' Same lookup pattern as GetUnifiedCreditTaxExemption, reading IndividualYearlyGiftTaxExclusion
  ''' with YearlyGiftLimit as the fallback.
  ''' </summary>
  Public Function GetYearlyGiftLimit(ByVal CurrentYear As Integer) As Decimal   'gift only
    Try

      Dim amount As Decimal = YearlyGiftLimit
      Dim paramchangedictionary As Dictionary(Of Integer, ParmChange) = Parameters.MergedParamChangeDictionary
      With paramchangedictionary
        If paramchangedictionary Is Nothing OrElse .Count = 0 OrElse (Not .ContainsKey(CurrentYear)) Then
          If InDevEnv() Then : Stop : End If
        End If
        If paramchangedictionary IsNot Nothing AndAlso .Count > 0 AndAlso .ContainsKey(CurrentYear) AndAlso .Item(CurrentYear).IndividualYearlyGiftTaxExclusion >= 0 Then
          amount = .Item(CurrentYear).IndividualYearlyGiftTaxExclusion
        End If
      End With
      GetYearlyGiftLimit = amount
    Catch ex As Exception
      ExceptionManager.Publish(ex)
      MyMsgBox(ex.Message + vbCrLf + vbCrLf + "1. GetYearlyGiftLimit", MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
    End Try
  End Function
  ''' <summary>
  ''' Same lookup pattern, reading ExcessGiftTaxRate with GiftTaxRate (0.55) as the fallback.
  ''' </summary>
  Public Function GetGiftTaxRate(ByVal CurrentYear As Integer) As Decimal
    Try

      Dim rate As Decimal = GiftTaxRate
      Dim paramchangedictionary As Dictionary(Of Integer, ParmChange) = Parameters.MergedParamChangeDictionary
      With paramchangedictionary
        If paramchangedictionary Is Nothing OrElse .Count = 0 OrElse (Not .ContainsKey(CurrentYear)) Then
          If InDevEnv() Then : Stop : End If
        End If
        If paramchangedictionary IsNot Nothing AndAlso .Count > 0 AndAlso .ContainsKey(CurrentYear) AndAlso .Item(CurrentYear).ExcessGiftTaxRate >= 0 Then
          rate = .Item(CurrentYear).ExcessGiftTaxRate
        End If
      End With
      GetGiftTaxRate = rate
    Catch ex As Exception
      ExceptionManager.Publish(ex)
      MyMsgBox(ex.Message + vbCrLf + vbCrLf + "1. GetGiftTaxRate", MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
    End Try
  End Function
  ''' <summary>
  ''' Same lookup pattern, reading ExcessEstateTaxRate with EstateTaxRate (0.4) as the fallback;
  ''' DetermineEffectiveDeathTaxes calls it up to three times per death.
  ''' </summary>
  Public Function GetEstateTaxRate(ByVal CurrentYear As Integer) As Decimal
    Try

      Dim rate As Decimal = EstateTaxRate
      Dim paramchangedictionary As Dictionary(Of Integer, ParmChange) = Parameters.MergedParamChangeDictionary
      With paramchangedictionary
        If paramchangedictionary Is Nothing OrElse .Count = 0 OrElse (Not .ContainsKey(CurrentYear)) Then
          If InDevEnv() Then : Stop : End If
        End If
        If paramchangedictionary IsNot Nothing AndAlso .Count > 0 AndAlso .ContainsKey(CurrentYear) AndAlso .Item(CurrentYear).ExcessEstateTaxRate >= 0 Then
          rate = .Item(CurrentYear).ExcessEstateTaxRate
        End If
      End With
      GetEstateTaxRate = rate
    Catch ex As Exception
      ExceptionManager.Publish(ex)
      MyMsgBox(ex.Message + vbCrLf + vbCrLf + "1. GetEstateTaxRate", MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
    End Try
  End Function
  ''' <summary>
  ''' Acts only in the year after a spouse's death. With thelastdeath False, the leftover credit is
  ''' written to the surviving spouse's DeathTaxData; with it True, the portable credit saved
  ''' earlier on the decedent's own record is added to their exemption before the estate is charged.
  ''' </summary>
  Public Sub DetermineEffectiveDeathTaxes(ByVal currentyear As Integer, Optional ByVal thelastdeath As Boolean = False)
    Dim pperson As PlanItem = Nothing
    Dim withtitle As String = ""
    Dim withdeceasedspouse As Boolean = False
    Dim haverecord As Boolean
    Dim estateamt As Decimal
    Dim spousedtax As DeathTaxData = Nothing
    Dim survivingdtax As DeathTaxData = Nothing
    Dim remainingportable As Decimal

    Dim excessestatetaxamt As Decimal
    Dim effectiveestatetaxrate As Decimal = 0
    Dim usedcreditamt As Decimal
    Dim theage As Integer


    For Each pperson In Persons.theCollection
      theage = currentyear - Year(pperson.BirthDate)
      If pperson.IsASpouse Then
        ' Set from thelastdeath on every spouse, so it is the same for the whole loop.
        withdeceasedspouse = thelastdeath
        ' A spouse who died the previous year becomes the decedent; if more than one matches, the
        ' last one in the collection wins.
        If pperson.DeathYear + 1 = currentyear Then 'deceased spouse tax data - just died previous year
          haverecord = True
          spousedtax = pperson.DeathTaxData
          withtitle = pperson.Title
        Else
          ' Other spouses are taken as the survivor only when this is not the last death.
          If Not withdeceasedspouse Then
            survivingdtax = pperson.DeathTaxData
          End If
        End If
      End If
    Next pperson
    If haverecord Then
      If TraceSwitchEstateAccounting Then : TraceOpened() : End If
      Trace(currentyear, "------------- Death of " & withtitle & ": determine tax results for gifts and estate")
      spousedtax.TheLastDeath = withdeceasedspouse
      spousedtax.UnifiedCreditTaxExemption = GetUnifiedCreditTaxExemption(currentyear)
      ' Starts the running credit balance, which is then reduced by gifts, raised by any portable
      ' credit and finally charged with the estate.
      remainingportable = spousedtax.UnifiedCreditTaxExemption 'unified credit tax exemption from gift giving adjusted based on gifts given
      Trace(currentyear, withtitle & "'s maximum unified credit tax exemption is " & FormatDollars(remainingportable, "###,###,###,##0"))
      usedcreditamt = spousedtax.UnifiedCreditUsed
      ' Stops only under the development environment when gifts used more credit than the
      ' exemption allows; execution continues with the same values.
      If usedcreditamt > remainingportable Then : If InDevEnv() Then : Stop : End If : End If  'debug

      'process totals for excess gift value and tax amounts not already done
      '- taxes

      Trace(currentyear, "------------- Show tax payments for yearly gift amounts")
      Trace(currentyear, withtitle & " gave a total amount of " & FormatDollars(spousedtax.TotalIndividualGiftAmount, "###,###,###,##0") & " as gifts")

      ' Chooses the branch on the tax paid, not on the excess amount, so an excess that produced
      ' no tax is reported as covered.
      If spousedtax.TotalExcessGiftTaxAmount > 0 Then
        Trace(currentyear, withtitle & " had a total of yearly excess gift amounts of " & FormatDollars(spousedtax.TotalExcessGiftAmount, "###,###,###,##0") & " - each excess was subject to an excess gift tax at the year end")
        Trace(currentyear, withtitle & " paid a total yearly excess gift tax of " & FormatDollars(spousedtax.TotalExcessGiftTaxAmount, "###,###,###,##0") & " - each tax charge was collected from available assets at the year end")
      Else
        Trace(currentyear, withtitle & " had no excess gift tax charged, any tax liability was covered by the unified credit tax exemption")
      End If

      If spousedtax.TotalWithdrawalTaxAmount > 0 Then
        Trace(currentyear, withtitle & "'s withdrawals for gifts had a total income/penalty tax of " & FormatDollars(spousedtax.TotalWithdrawalTaxAmount, "###,###,###,##0") & " - tax charges were collected at year end")
      End If

      If usedcreditamt > 0 Then
        remainingportable = remainingportable - usedcreditamt
        Trace(currentyear, withtitle & "'s current unified credit tax exemption after deduction for prior excess gift amounts is " & FormatDollars(remainingportable, "###,###,###,##0"))
      End If

      ' On the last death, UnifiedCreditTaxExemptionSaved holds what the earlier decedent left to
      ' this person at their own death.
      If withdeceasedspouse Then
        If spousedtax.UnifiedCreditTaxExemptionSaved > 0 Then
          Trace(currentyear, withtitle & " receives a portable unified credit tax exemption from spouse of " & FormatDollars(spousedtax.UnifiedCreditTaxExemptionSaved, "###,###,###,##0"))
          remainingportable = remainingportable + spousedtax.UnifiedCreditTaxExemptionSaved
          Trace(currentyear, withtitle & "'s current unified credit tax exemption after portable addition is " & FormatDollars(remainingportable, "###,###,###,##0"))
        End If
      End If
      ' Records the balance after gifts and portability but before the estate, which is the figure
      ' traced later as the available balance.
      spousedtax.UnifiedCreditTaxExemptionAfterGifts = remainingportable

      If Not withdeceasedspouse Then
        ' Provisional value for the survivor; the post-estate balance overwrites it further down.
        survivingdtax.UnifiedCreditTaxExemptionSaved = remainingportable
      End If

      Trace(currentyear, "------------- Process any tax liability for an excess estate value")
      ' The estate value comes from GetNetWorthOfPerson, which is given the decedent's
      ' DeathTaxData.
      estateamt = GetNetWorthOfPerson(currentyear, withtitle, True, True, spousedtax)
      spousedtax.TotalEstateAmount = estateamt

      ' Example: balance 5,450,000, estate 6,000,000, rate 0.4 gives an excess of 550,000, a tax
      ' of 220,000 and an effective rate of 220,000 / 6,000,000 = 0.036667.
      If estateamt > remainingportable Then  'process an excess estate tax 
        ' With no credit left the whole estate is taxed, so the effective rate equals the
        ' statutory rate.
        If remainingportable = 0 Then
          excessestatetaxamt = Math.Round(estateamt * GetEstateTaxRate(currentyear), 0)
          effectiveestatetaxrate = GetEstateTaxRate(currentyear)
          spousedtax.ExcessEstateAmount = estateamt
        Else
          excessestatetaxamt = Math.Round((estateamt - remainingportable) * GetEstateTaxRate(currentyear), 0) ' e.g. 550,000 excess * .25 = 137,500
          effectiveestatetaxrate = Math.Round(excessestatetaxamt / estateamt, 6)
          spousedtax.ExcessEstateAmount = estateamt - remainingportable
        End If
        spousedtax.ExcessEstateTaxAmount = excessestatetaxamt
        spousedtax.EffectiveEstateTaxRate = effectiveestatetaxrate
        ' An excess estate consumes all credit, so nothing ports to the survivor.
        remainingportable = 0
      Else 'not an excess estate 
        ' The estate is covered, so the leftover can port, e.g. 5,450,000 - 2,000,000 = 3,450,000.
        ' This branch leaves ExcessEstateTaxAmount and EffectiveEstateTaxRate as they already were
        ' on the record.
        remainingportable = remainingportable - estateamt
      End If
      Trace(currentyear, withtitle & " has an available unified credit tax exemption balance of " & FormatDollars(spousedtax.UnifiedCreditTaxExemptionAfterGifts, "###,###,###,##0"))
      Trace(currentyear, withtitle & " has a total estate value of " & FormatDollars(estateamt, "###,###,###,##0"))
      If excessestatetaxamt > 0 Then
        Trace(currentyear, withtitle & " has an excess estate value of " & FormatDollars(spousedtax.ExcessEstateAmount, "###,###,###,##0") & " subject to excess estate tax rate of " & FormatPercent(GetEstateTaxRate(currentyear)))
        Trace(currentyear, withtitle & " has a tax amount to be paid from estate of " & FormatDollars(excessestatetaxamt, "###,###,###,##0"))
        Trace(currentyear, withtitle & " has an effective estate tax rate calculated to be " & FormatPercent(effectiveestatetaxrate) & " based on the tax amount divided by the estate amount")
        Trace(currentyear, withtitle & " has a net after-tax estate value of " & FormatDollars(estateamt - excessestatetaxamt, "###,###,###,##0"))
      Else
        Trace(currentyear, withtitle & " has an effective estate tax rate = 0 since the tax liability is covered by the unified credit tax exemption")
      End If

      ' The post-estate leftover is stored both as the survivor's saved portable credit and as the
      ' decedent's credit.
      If Not withdeceasedspouse Then
        survivingdtax.UnifiedCreditTaxExemptionSaved = remainingportable
        Trace(currentyear, withtitle & " has left a remaining portable unified credit tax exemption balance of " & FormatDollars(remainingportable, "###,###,###,##0"))
        spousedtax.UnifiedCreditTaxExemptionCredit = remainingportable
      End If
      If TraceSwitchEstateAccounting Then : TraceClosed() : End If
    End If
  End Sub
  ''' <summary>
  ''' Applies the effective rate that DetermineEffectiveDeathTaxes stored on the person's
  ''' DeathTaxData to TaxableAmount, falling back to EstateTaxRate when the stored rate is negative.
  ''' Example: 0.036667 × 1,000,000 gives 36,667.
  ''' </summary>
  Public Function GetEstateTaxAmount(ByVal CurrentYear As Integer, ByRef PersonObject As PlanItem, ByVal TaxableAmount As Decimal) As Decimal
    Try

      Dim dtaxdata = PersonObject.DeathTaxData
      Dim estatetaxrate As Decimal = EstateTaxRate
      If dtaxdata.EffectiveEstateTaxRate >= 0 Then
        estatetaxrate = dtaxdata.EffectiveEstateTaxRate
      Else
        If InDevEnv() Then : Stop : End If
      End If
      ' Halts under the development environment when the statutory rate is in use although only
      ' part of the estate was excess, a case in which a lower effective rate would be expected.
      If estatetaxrate = EstateTaxRate AndAlso dtaxdata.ExcessEstateAmount < dtaxdata.TotalEstateAmount Then
        If InDevEnv() Then : Stop : End If
      End If
      ' Math.Round on a Decimal with no digit count rounds to a whole amount, with midpoints going
      ' to the even value.
      Return Math.Round(TaxableAmount * estatetaxrate)
    Catch ex As Exception
      ExceptionManager.Publish(ex)
      MyMsgBox(ex.Message + vbCrLf + vbCrLf + "1. GetEstateTaxAmount", MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
    End Try
  End Function

  ''' <summary>
  ''' The plan rate is the federal plus the state rate from this year's parameter data, each added
  ''' only when it is 0 or more. Accounts are then tested by tax flags in order, and the first match
  ''' wins. Example with federal 0.22 and state 0.05: TaxNormal gives 0.27, TaxExemptState gives
  ''' 0.22, TaxExemptFed gives 0.05, and both exemptions give 0.
  ''' </summary>
  Public Function GetOrdinaryIncomeTaxRate(ByVal CurrentYear As Integer, ByVal CallerObject As PlanItem, Optional ByVal ForWithdrawal As Boolean = False, Optional ByVal PlanRateOnly As Boolean = False) As Decimal
    Try

      Dim plantaxrate As Decimal = 0
      Dim desiredtaxrate As Decimal = 0
      Dim fedrate As Decimal = 0
      Dim staterate As Decimal = 0

      Dim pchange As ParmChange = GetThisYearsParamData(CurrentYear, CallerObject)
      With pchange
        If .FederalIncomeTax >= 0 Then
          fedrate = .FederalIncomeTax
          plantaxrate += fedrate
        End If
        If .StateIncomeTax >= 0 Then
          staterate = .StateIncomeTax
          plantaxrate += staterate
        End If
      End With

      If PlanRateOnly Then Return plantaxrate 'not effective tax rate involved in local tax determination

      With CallerObject
        Select Case .ObjectType
          Case "account"
            If .TaxNormal Then
              desiredtaxrate = plantaxrate
            ' Deferred accounts are untaxed while growing; when ForWithdrawal is True this test
            ' fails and the later flag tests decide the rate.
            ElseIf .TaxNormalDeferred AndAlso Not ForWithdrawal Then
              desiredtaxrate = 0
            ElseIf .TaxExemptFed AndAlso .TaxExemptState Then
              desiredtaxrate = 0
            ElseIf .TaxExemptState AndAlso fedrate >= 0 Then
              desiredtaxrate = fedrate
            ElseIf .TaxExemptFed AndAlso staterate >= 0 Then
              desiredtaxrate = staterate
            Else
              desiredtaxrate = plantaxrate
            End If
          ' Every other object type pays the full plan rate.
          Case Else
            desiredtaxrate = plantaxrate
        End Select
        GetOrdinaryIncomeTaxRate = desiredtaxrate
      End With
    Catch ex As Exception
      ExceptionManager.Publish(ex)
      MyMsgBox(ex.Message + vbCrLf + vbCrLf + "1. GetEstateTaxAmount", MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
    End Try
  End Function
  ''' <summary>
  ''' Dividends are taxed at the same rate as long-term capital gains.
  ''' </summary>
  Public Function GetDividendTaxRate(ByVal CurrentYear As Integer, ByVal CallerObject As PlanItem) As Decimal
    Return GetLongTermCapitalGainsTax(CurrentYear, CallerObject)
  End Function

  ''' <summary>
  ''' Unrealized gains carry no tax.
  ''' </summary>
  Public Function GetLongTermTaxRate(ByVal CurrentYear As Integer, ByVal CallerObject As PlanItem, ByVal Realized As Boolean) As Decimal
    If Realized Then
      Return GetLongTermCapitalGainsTax(CurrentYear, CallerObject)
    End If
    Return 0
  End Function
  ''' <summary>
  ''' Returns the capital gains rate plus the state income tax rate, each taken only when it is 0 or
  ''' more. With no parameter data it returns the module default without any state rate. Example:
  ''' 0.15 + 0.05 = 0.20.
  ''' </summary>
  Public Function GetLongTermCapitalGainsTax(ByVal CurrentYear As Integer, ByVal CallerObject As PlanItem) As Decimal
    Try

      Dim thetax As Decimal = CapitalGainsTax
      Dim pchange As ParmChange = GetThisYearsParamData(CurrentYear, CallerObject)
      With pchange
        ' OrElse keeps .CapitalGainsTax from being read when pchange is Nothing.
        If pchange Is Nothing OrElse .CapitalGainsTax < 0 Then
          If InDevEnv() Then : Stop : End If
        End If
        If pchange Is Nothing Then Return thetax

        If .CapitalGainsTax >= 0 Then
          thetax = .CapitalGainsTax
        End If
        If .StateIncomeTax >= 0 Then
          thetax += .StateIncomeTax
        End If
        Return thetax
      End With
    Catch ex As Exception
      ExceptionManager.Publish(ex)
      MyMsgBox(ex.Message + vbCrLf + vbCrLf + "1. GetLongTermCapitalGainsTax", MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
    End Try
  End Function

End Module
