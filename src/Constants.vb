''' <summary>
''' Holds the fixed values the planner's other code refers to: enums whose members are distinct
''' powers of two, display labels, format patterns, identifier strings for collections and single
''' items, numeric codes for grids, print jobs and charts, and integer step codes for the yearly
''' calculation. Every member is Public in a Module, so any code in the project can use the names
''' without qualification. Each value is fixed at compile time, so changing one changes every place
''' that uses it, and any text already stored with the old value will no longer match.
''' </summary>
Module Constants
'This module contains all the constants used by the Planner application

    Public Enum SortTarget
        ''' <summary>
        ''' Members are single bits from 1 to 32 and none is zero, so a SortTarget variable left at
        ''' its default of 0 matches no member; two targets can be joined with Or, e.g.
        ''' TREEVIEWSEQUENCE Or PARAMETERCHANGEDATE gives 6.
        ''' </summary>
        NOTARGET = 1
        TREEVIEWSEQUENCE = 2
        PARAMETERCHANGEDATE = 4
        DEFAULTSHORTFALLRANK = 8
        ASSIGNEDSHORTFALLRANK = 16
        DEFAULTSHORTFALLSORTINDEX = 32
    End Enum

    Public Const NOSELECTION As String = ""
    ''' <summary>
    ''' The five start-year labels are all different, so a string equal to one of them can match no
    ''' other.
    ''' </summary>
    Public Const PLANSTART As String = "Plan Start Year"
    Public Const TRANSFERSTART As String = "Transfer Start Year"
    Public Const DEPOSITSTART As String = "Deposit Start Year"
    Public Const WITHDRAWALSTART As String = "Withdrawal Start Year"
    Public Const COSTSTART As String = "Cost Start Year"

    Public Enum IndexingStartYear
        ''' <summary>
        ''' Numbering starts at 1 here as in the other enums, so an unassigned variable, which holds
        ''' 0, is not NOTSELECTED.
        ''' </summary>
        NOTSELECTED = 1
        INSTRUCTIONSTARTYEAR = 2 'use the instruction's start year
        PLANSTARTYEAR = 4 'adjust the begin index year value to reflect the plan year instead
    End Enum

    Public Enum ForecasterFileType
        ''' <summary>
        ''' UNREADABLE is a real member with value 1 rather than the zero default, and the other
        ''' file kinds take the next bits: 2, 4 and 8.
        ''' </summary>
        UNREADABLE = 1
        BINARYSTREAM = 2
        XMLPLAINTEXT = 4
        XMLENCODED = 8
    End Enum

    Public Const FormNoticeNumber As Integer = 2

    'Browser control constants
    Public Const navOpenInNewWindow As Short = 1
    ''' <summary>
    ''' The navigation flags are separate bits, so navNoHistory Or navNoReadFromCache yields 6, and
    ''' each flag can still be tested with And.
    ''' </summary>
    Public Const navNoHistory As Short = 2
    Public Const navNoReadFromCache As Short = 4
    Public Const navNoWriteToCache As Short = 8

    Public Const ShortfallRankingPrompt As String = "Needs a value assigned via parameters edit"
    Public Const WithdrawalRulesText As String = "Wthdrw Rules"

    Public Enum Export
        ''' <summary>
        ''' The first three members name result displays and the last three name how much of a
        ''' component is included; because each is its own bit, a pairing such as
        ''' RESULTDISPLAYJOURNALED Or COMPONENTONLY gives 12 and matches no other pairing.
        ''' </summary>
        RESULTDISPLAYMONTCARLO = 1
        RESULTDISPLAYDECISIONRULES = 2
        RESULTDISPLAYJOURNALED = 4
        COMPONENTONLY = 8
        CHILDONLY = 16
        COMPONENTWITHCHILDREN = 32
    End Enum

    ''' <summary>
    ''' These stamps begin with a capital letter, while SUMMARY_ID and PLANDESCRIPTION_ID below are
    ''' all lower case, so a case-sensitive comparison treats each pair as different strings.
    ''' </summary>
    Public Const SUMMARYOBJECTIDSTAMP As String = "Summary"
    Public Const PLANDESCRIPTIONIDSTAMP As String = "PlanDescription"

    'special strings for breaking up print strings
    Public Const NL As String = vbNewLine
    Public Const T As String = "" & vbTab & ""
    Public Const CR As String = vbCr

    Public Const PLANSAVELIMIT = 2

    'constants used by modPlanBinaryList
    Public Const PLANSERIALBREAK6 As Int32 = 1000
    ''' <summary>
    ''' The six breaks are evenly spaced 100 apart, falling from BREAK6 at 1000 to BREAK1 at 500.
    ''' </summary>
    Public Const PLANSERIALBREAK5 As Int32 = 900
    Public Const PLANSERIALBREAK4 As Int32 = 800
    Public Const PLANSERIALBREAK3 As Int32 = 700
    Public Const PLANSERIALBREAK2 As Int32 = 600
    Public Const PLANSERIALBREAK1 As Int32 = 500

    Public Const GRIDVIEWPRINTCHARACTERLIMIT As Integer = 40


    'constants used for the gridviews
    Public Const LEVEL0INDENT = 0
    ''' <summary>
    ''' Each nesting level adds 30 to the indent, so level n sits at 30 times n; for example, level
    ''' 2 is at 60.
    ''' </summary>
    Public Const LEVEL1INDENT = 30
    Public Const LEVEL2INDENT = 60
    Public Const LEVEL3INDENT = 90 'add the checkbox width to the child indent

    Public Const RUNASISBUTTON = 45
    Public Const RECALCULATEBUTTON = 46

    ''' <summary>
    ''' Matches the text that Boolean.ToString returns for True, so a Boolean written out as text
    ''' can be compared with it.
    ''' </summary>
    Public Const TRUESTRING As String = "True"

    Public Const USERFILENAME As String = "forecasterusers.dat"
    Public Const FORECASTERHOMEPAGE As String = "http://www.retirement-planning.example"
    Public Const FORECASTERREGISTRATIONPAGE As String = "http://www.retirement-planning.example/register.html"
    Public Const PLANNERAPPLICATIONNAME As String = "Forecaster"
    Public Const APP_NAME As String = "forecaster"
    Public Const UNTITLED_FILE_NAME As String = "Untitled"
    Public Const PLANOUTLINE As String = "Plan Outline"

    Public Const ALLRESULTS As String = "Combined Yearly Results"
    Public Const ESTATERESULTS As String = "Estate Planning Results"
    Public Const MONTECARLOSIMULATION As String = "Monte Carlo Simulation"


    'The following strings, combined with CALCULATE, are used by the GetSelection method
    Public Const MAKENEWSELECTION As String = "Make a selection"
    Public Const CALCULATE As String = "Calculate The Forecast With Your Specified Numbers"
    Public Const SIMULATE As String = "Run Monte Carlo Simulation With Your Uncertain Numbers"

    Public Const FORCECATCH As Long = 3333

    Public Const ERRORMESSAGEFLAG As String = "####"

    ''' <summary>
    ''' DATEFORMAT is a composite pattern with a {0} placeholder for String.Format, while DATES is
    ''' the bare pattern for a date's ToString; both give a short month name, the day without a
    ''' leading zero and a four-digit year.
    ''' </summary>
    Public Const DATEFORMAT As String = "{0:MMM d yyyy}"
    Public Const DATES As String = "MMM d yyyy"
    ''' <summary>
    ''' The trailing 0 forces at least one digit, so zero prints as 0 instead of nothing; there are
    ''' no decimal places, so 1234567.6 prints as 1,234,568 with DOLLARS and as 1234568 with
    ''' DOLLARSWITHOUTCOMMAS.
    ''' </summary>
    Public Const DOLLARSFORMAT As String = "{0:###,###,###,##0}"
    Public Const DOLLARS As String = "###,###,###,##0"
    Public Const DOLLARSWITHOUTCOMMAS As String = "###########0"

    Public Const DELIMITOR As String = "******"
    Public Const DELIMITOR4 As String = "------"

    ''' <summary>
    ''' Dividing 250000 by this value gives 250.
    ''' </summary>
    Public Const VALUEDIVISOR As Short = 1000

    ''' <summary>
    ''' Every piece is a literal or vbNewLine, so the joined text is still a compile-time constant;
    ''' each doubled quote becomes a single quote mark in the text.
    ''' </summary>
    Public Const PHONEHOMENOTICE As String = "NOTE: This program connects with the" & vbNewLine &
        "Garsaria Web site at every startup" & vbNewLine &
        "to check for a new version." & vbNewLine &
        "See ""Help/Test For New Version...""" & vbNewLine &
        "to change this option."

    Public Const PHONEHOMENOTICESPLASH As String = "Checking for update..." & vbNewLine &
                "See ""Help/Test For New Version..."""

    Public Const UPDATECHECKNOTE As String = "Use ""Help/Test For New Version...""" & vbNewLine &
                    " to test for an available update."

    'constants used to identify the different windows
    Public Const DATAENTRYWINDOWNORMAL  As String = "1"
    ''' <summary>
    ''' Window identifiers are strings, so they are compared as text rather than as numbers.
    ''' </summary>
    Public Const DATAENTRYWINDOWMONTECARLO As String = "2"

    'Gridview Types
    Public Const YEARLYGRID As Integer = 1
    ''' <summary>
    ''' Grid types run from 1 to 7 with no gaps, one code per grid.
    ''' </summary>
    Public Const JOURNALGRID As Integer = 2
    Public Const ESTATEGRID As Integer = 3
    Public Const ALLRESULTSGRID As Integer = 4
    Public Const PENSIONGRID As Integer = 5
    Public Const MONTECARLOGRID As Integer = 6
    Public Const DECISIONRULESGRID As Integer = 7

    'FormPrint print types
    Public Const PRINTSINGLENOT As Short = 0
    ''' <summary>
    ''' Print types run from 0 to 10; PRINTSINGLENOT is the only zero, which is also the value of an
    ''' unset Short.
    ''' </summary>
    Public Const PRINTOUTLINE As Short = 1
    Public Const PRINTPERSONDATA As Short = 2
    Public Const PRINTRESULTS As Short = 3
    Public Const PRINTOBJECTDATA As Short = 4
    Public Const PRINTPARAMDATA As Short = 5

    Public Const PRINTTITLEPAGE As Short = 6
    Public Const PRINTSETUP As Short = 7
    Public Const PRINTOVERALLRESULTS As Short = 8
    Public Const PRINTESTATERESULTS As Short = 9
    Public Const PRINTMONTECARLORESULTS As Short = 10

    'constants used by Collection classes defined in Input
    Public Const ANNUITY_COLLECTION_ID As String = "annuities"
    ''' <summary>
    ''' Collection identifiers are lower-case plurals, distinct from the single-item identifiers
    ''' that follow.
    ''' </summary>
    Public Const ACCOUNT_COLLECTION_ID As String = "accounts"
    Public Const INSURANCE_COLLECTION_ID As String = "insurances"
    Public Const IRA_COLLECTION_ID As String = "iras"
    Public Const PENSION_COLLECTION_ID As String = "pensions"
    Public Const PERSON_COLLECTION_ID As String = "persons"
    Public Const PARAMS_COLLECTION_ID As String = "parameters"
    Public Const BENEFICIARY_COLLECTION_ID As String = "beneficiaries"
    Public Const TRANSFER_COLLECTION_ID As String = "transfers"
    Public Const DEPOSIT_COLLECTION_ID As String = "deposits"
    Public Const PAYIN_COLLECTION_ID As String = "payins"
    Public Const PAYOUT_COLLECTION_ID As String = "payouts"
    Public Const PARAMETERCHANGE_COLLECTION_ID As String = "parameterchanges"
    Public Const ASSIGNEDSOURCERANK_COLLECTION_ID As String = "assignedsourceranks"

    Public Const COLLECTION_ID As String = "collection"
    Public Const SUMMARY_ID As String = "summary"
    Public Const ASSETCOLLECTION_ID As String = "assetcollection"
    Public Const ANNUITY_ID As String = "annuity"
    Public Const ACCOUNT_ID As String = "account"
    Public Const INSURANCE_ID As String = "insurance"
    Public Const IRA_ID As String = "ira"
    Public Const PENSION_ID As String = "pension"
    Public Const PERSON_ID As String = "person"
    Public Const PARAMS_ID As String = "params"
    Public Const ALLPLANRESULTS_ID As String = "planresults"
    Public Const MONTECARLORESULTS_ID As String = "montecarloresults"
    Public Const DECISIONRULESRESULTS_ID As String = "decisionrulesresults"
    Public Const MARKETSIMULATIONRESULTS_ID = "marketsimulationresults"
    Public Const SHORTFALLACCOUNT_ID As String = "shortfallaccount"
    Public Const PLANDESCRIPTION_ID As String = "plandescription"
    Public Const BENEFICIARY_ID As String = "beneficiary"
    Public Const TRANSFER_ID As String = "transfer"
    Public Const DEPOSIT_ID As String = "deposit"
    ''' <summary>
    ''' These two stored words differ from the constant names, with cost for PAYIN_ID and withdrawal
    ''' for PAYOUT_ID, so text matching must use the values and not the names.
    ''' </summary>
    Public Const PAYIN_ID As String = "cost"
    Public Const PAYOUT_ID As String = "withdrawal"
    Public Const PARAMETERCHANGE_ID As String = "parameterchange"
    Public Const ASSIGNEDSOURCERANK_ID As String = "assignedsourcerank"

    Public Const THIRDPARTYOWNER As String = "Third Party"

    'Used in making the chart
    Public Const LINECHART As Integer = 1
    ''' <summary>
    ''' Chart kinds are numbered 1 to 4, one code each.
    ''' </summary>
    Public Const AREACHART As Integer = 2
    Public Const PIECHART As Integer = 3
    Public Const HISTOGRAM As Integer = 4

    'Used by the YearlyCalculations class to sequence the instructions
    Public Const IGNORE = 0
    ''' <summary>
    ''' Codes increase strictly down the list, in bands: 1 to 6 for starting and finishing, 12 to 26
    ''' for deposits, earnings and transfers, 41 to 57 for payouts, and 60 to 70 for payments, taxes
    ''' and the last test, with unused numbers between the bands.
    ''' </summary>
    Public Const INITIALIZECALCULATION As Integer = 1
    Public Const INITIALIZEYEARLY As Integer = 2
    Public Const FINISHYEARLY As Integer = 3
    Public Const FINISHCALCULATION As Integer = 5
    Public Const FINDAVERAGEROI As Integer = 6
    Public Const COVERMANDATEDPAYMENTS As Integer = 12
    Public Const ADDDEPOSITS As Integer = 15
    Public Const ADDINVESTMENTEARNINGS As Integer = 16
    Public Const ADDCAPITALGAINS As Integer = 17
    Public Const ADDDIVIDENDS As Integer = 18
    Public Const PAYLIFEINSURANCEBENEFITS As Integer = 20
    Public Const PAYOWNERDEATHBENEFITS As Integer = 21
    Public Const PAYMONEYTRANSFERS As Integer = 22
    Public Const PAYTRANSFERSBEFOREEARNINGSCALCULATED As Integer = 24
    Public Const RECEIVEMONEYTRANSFERS As Integer = 26
    Public Const GETPENSIONPAYMENTS As Integer = 41
    Public Const GETANNUITYPAYMENTS As Integer = 42
    Public Const GETFIXEDPAYOUTS As Integer = 43
    Public Const GETIRAELECTIVES As Integer = 44
    Public Const GETIRAMINIMUMS As Integer = 45
    Public Const GETIRALIMITED As Integer = 46
    Public Const GETIRAUNRESTRICTED As Integer = 47
    Public Const GETDISCRETIONARYPAYOUTS As Integer = 51
    Public Const GETTAXFREEACCOUNTPAYOUTS As Integer = 52
    Public Const GETANNUITYPAYOUTS As Integer = 53
    Public Const GETLONGTERMASSETPAYOUTS As Integer = 55
    Public Const GETRANKEDPAYOUTS As Integer = 56
    Public Const GETUNRANKEDPAYOUTS As Integer = 57
    Public Const PAYIRADISTRIBUTIONTAX As Integer = 60
    Public Const PAYMANDATEDPAYMENTS As Integer = 62
    Public Const PAYEXCESSTOSURPLUSDEST As Integer = 64
    Public Const PAYEXCESSGIFTAMOUNTTAX As Integer = 65
    Public Const TESTFORREMOVALOFREALIZEDGAIN As Integer = 70


End Module
