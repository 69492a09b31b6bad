Imports Microsoft.VisualBasic

''' <summary>
''' Holds the inputs and results for one transfer between two PlanItem objects. It has no methods,
''' so callers must set and read every field themselves.
''' </summary>
Class TransferDetails
    Public TransCode As Integer
    Public CurrentYear As Integer
    Public SourceObject As PlanItem
    Public GrantorDetailsObject As OwnerDetails
    Public RecipientDetailsObject As OwnerDetails
    Public DestinationObject As PlanItem
    Public TaxDeferredRollover As Boolean
    Public RothConversionRollover As Boolean
    Public IRATaxableDistribution As Boolean
    Public IRATaxFromOtherSource As Boolean
    Public IRATaxFromIRAFunds As Boolean
    Public IRATaxFromSelectedAccount As Boolean
    Public IRATaxSourceAccountTitle As String
    Public IRASpecifiedTaxRate As Decimal
    Public IRATaxamountPaid As Decimal
    Public NoGiftTax As Boolean
    Public RecipientsAreBeneficiaries As Boolean
    Public TransferResultAmount As Decimal
    Public CurrentIndexedTransferAmount As Decimal
    ''' <summary>
    ''' This is a Visual Basic Collection that nothing here creates. It stays Nothing until a caller
    ''' assigns one.
    ''' </summary>
    Public GiftDetailsCollection As Collection
    Public WithdrawalAmount As Decimal
    Public WithdrawalTaxAmount As Decimal
    Public TotalDeliveryAmount As Decimal
End Class


''' <summary>
''' Describes the owner, and an optional joint owner, of a PlanItem. Each Boolean flag starts False,
''' so a new instance asserts nothing until a caller sets the flags. The Date fields start at
''' Date.MinValue and the String fields start as Nothing.
''' </summary>
Class OwnerDetails
    Public OwnerNotFound As Boolean = False
    Public OwnerDead As Boolean = False
    Public OwnerIsAPerson As Boolean = False
    Public OwnerIsASpouse As Boolean = False
    Public OwnerIsSourceOfFunds As Boolean = False
    Public OwnerIsIrrevocableTrust As Boolean = False
    Public OwnerIs3rdParty As Boolean = False
    Public OwnerBirthDate As Date
    Public JointOwnerExists As Boolean = False
    Public JointOwnerNotFound As Boolean = False
    Public JointOwnerDead As Boolean = False
    Public JointOwnerIsAPerson As Boolean = False
    Public JointOwnerIsASpouse As Boolean = False
    Public JointOwnerIsSourceOfFunds As Boolean = False
    Public JointOwnerIsIrrevocableTrust As Boolean = False
    Public JointOwnerIs3rdParty As Boolean = False
    Public JointOwnerBirthDate As Date
    Public ObjectIsInsurancePolicy As Boolean = False
    Public OwnerNotFoundErrMsg As String
    Public OwnerTitle As String
    Public OwnerPersonName As String
    ''' <summary>
    ''' Both owner object references start as Nothing. Check them before use, because a caller may
    ''' have found no matching owner.
    ''' </summary>
    Public OwnerObject As PlanItem = Nothing
    Public JointOwnerTitle As String
    Public JointOwnerPersonName As String
    Public JointOwnerObject As PlanItem = Nothing
End Class

''' <summary>
''' Exception type specific to this application. Each constructor forwards to the matching
''' ApplicationException constructor, so the message and the inner exception are kept.
''' </summary>
Public Class ForecasterException
    Inherits System.ApplicationException
    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal Message As String)
        MyBase.New(Message)
    End Sub

    Public Sub New(ByVal message As String, ByVal innerEx As Exception)
        MyBase.New(message, innerEx)
    End Sub

End Class
