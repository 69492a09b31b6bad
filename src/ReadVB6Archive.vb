' Reads a binary archive made of tagged variant records and rebuilds the program's plan
' collections from it. BuildObjectsFromVB6ArchiveFile opens the file through OpenVB6ArchiveFile
' and reads seven top-level collections in a fixed order. For each collection it reads a count
' record, then for each item an array marker, and then hands the open file number to that item's
' ReadVB6Properties, which pulls its values through the GetProperty overloads. Every GetProperty
' call first checks a four-byte marker and a two-byte type code through TestFilePosition. The
' module fields FilePathName and FilePosition are shared by every reader and exist only to report
' where a bad record was found. ReadInstructions, ReadItem and ReadProperty walk over records
' without keeping their values, and they end the program on bad input instead of throwing.
Imports System.Text

Module ReadVB6Archive
  ''' <summary>
  ''' Tells ReadItem what to read. Numbering starts at 1 and runs on implicitly, so
  ''' readCollectionCount is 2 and readProperties is 10. ReadItem takes the operation as a plain
  ''' Integer and compares it against these values, so reordering the members changes which branch a
  ''' stored number selects.
  ''' </summary>
  Friend Enum FileReadOperation
    readArrayFlag = 1
    readCollectionCount
    readParameter
    readPerson
    readAnnuity
    readAsset
    readInsurance
    readIRA
    readPension
    readProperties
  End Enum

#Region "Constants"
  ''' <summary>
  ''' Fifteen major/minor/revision triples in strictly ascending version order, from 1.0.118 up to
  ''' 2.0.58. ObjectsAreSpecification tests them in number order and relies on that ordering, so a
  ''' new triple has to be appended with the next number and its own nested test.
  ''' </summary>
  Public Const OBJECTMAJOR1 As Short = 1
  Public Const OBJECTMINOR1 As Short = 0
  Public Const OBJECTREVISION1 As Short = 118
  Public Const OBJECTMAJOR2 As Short = 1
  Public Const OBJECTMINOR2 As Short = 0
  Public Const OBJECTREVISION2 As Short = 119
  Public Const OBJECTMAJOR3 As Short = 1
  Public Const OBJECTMINOR3 As Short = 0
  Public Const OBJECTREVISION3 As Short = 120
  Public Const OBJECTMAJOR4 As Short = 2
  Public Const OBJECTMINOR4 As Short = 0
  Public Const OBJECTREVISION4 As Short = 18
  Public Const OBJECTMAJOR5 As Short = 2
  Public Const OBJECTMINOR5 As Short = 0
  Public Const OBJECTREVISION5 As Short = 19
  Public Const OBJECTMAJOR6 As Short = 2
  Public Const OBJECTMINOR6 As Short = 0
  Public Const OBJECTREVISION6 As Short = 20
  Public Const OBJECTMAJOR7 As Short = 2
  Public Const OBJECTMINOR7 As Short = 0
  Public Const OBJECTREVISION7 As Short = 30
  Public Const OBJECTMAJOR8 As Short = 2
  Public Const OBJECTMINOR8 As Short = 0
  Public Const OBJECTREVISION8 As Short = 35
  Public Const OBJECTMAJOR9 As Short = 2
  Public Const OBJECTMINOR9 As Short = 0
  Public Const OBJECTREVISION9 As Short = 38
  Public Const OBJECTMAJOR10 As Short = 2
  Public Const OBJECTMINOR10 As Short = 0
  Public Const OBJECTREVISION10 As Short = 41
  Public Const OBJECTMAJOR11 As Short = 2
  Public Const OBJECTMINOR11 As Short = 0
  Public Const OBJECTREVISION11 As Short = 42
  Public Const OBJECTMAJOR12 As Short = 2
  Public Const OBJECTMINOR12 As Short = 0
  Public Const OBJECTREVISION12 As Short = 44
  Public Const OBJECTMAJOR13 As Short = 2
  Public Const OBJECTMINOR13 As Short = 0
  Public Const OBJECTREVISION13 As Short = 46
  Public Const OBJECTMAJOR14 As Short = 2
  Public Const OBJECTMINOR14 As Short = 0
  Public Const OBJECTREVISION14 As Short = 53
  Public Const OBJECTMAJOR15 As Short = 2
  Public Const OBJECTMINOR15 As Short = 0
  Public Const OBJECTREVISION15 As Short = 58

#End Region
  ''' <summary>
  ''' Set by OpenVB6ArchiveFile and read only to build the text of the exceptions thrown on
  ''' malformed records.
  ''' </summary>
  Friend FilePathName As String = ""
  ''' <summary>
  ''' A byte offset kept by hand beside the real file pointer: every FileGet in this module is
  ''' followed by an increment of the size it read. It appears in hex in the error messages, so any
  ''' new read must add its own increment or the offsets shown will drift.
  ''' </summary>
  Friend FilePosition As Integer
  ''' <summary>
  ''' Type codes stored in each record after its four-byte marker. The implicit numbering gives
  ''' vbInteger 2, vbLong 3, vbSingle 4, vbDouble 5, vbCurrency 6, vbDate 7, vbString 8 and
  ''' vbBoolean 11. Any marker value of vbArray (8192) or more is read as an array flag rather than
  ''' a property.
  ''' </summary>
  Friend Enum VB6VariantType
    vbEmpty = 0
    vbNull = 1  ' //Nothing
    vbInteger   ' 	//Two bytes, signed integer (I2)
    vbLong      ' 	//Four bytes, signed integer (I4)
    vbSingle    ' //Four bytes, single-precision real (R4)
    vbDouble    ' 	//Eight bytes, double-precision real (R8)
    vbCurrency  ' 	//Eight bytes, signed integer scaled by 10,000 (CY)
    vbDate      ' //Eight bytes, IEEE 64-bit floating point value (DATE)
    vbString    '	//Four bytes, length prefix plus zero or more character bytes (CHAR*)
    vbObject    '	//Four bytes, pointer to a class (FAR*)
    vbError     ' //Four bytes, SCODE (SHORT)
    vbBoolean   ' 	//Two bytes, restricted to 0 or -1 (VARIANT_BOOL)
    vbVariant   ' 	//Sixteen bytes (any standard type)
    vbByte = 17  '	//One byte, unsigned
    vbUserDefinedType = 36  '	//
    vbArray = 8192  '	//Array
  End Enum

  ''' <summary>
  ''' Returns which listed specification a version belongs to: the number of the lowest listed
  ''' triple that is not below the given version. Anything at or below 1.0.118 gives 1, and anything
  ''' above 2.0.53 gives 15. For example, 2.0.19 is above 1.0.118, 1.0.119, 1.0.120 and 2.0.18,
  ''' which gives 5, but not above 2.0.19, so the result stays 5. A value of 2.0.25 stops at 7
  ''' because it is not above 2.0.30. The three ByRef arguments are only read.
  ''' </summary>
  Public Function ObjectsAreSpecification(ByRef VersionMajor As Short, ByRef VersionMinor As Short, ByRef VersionRevision As Short) As Short
    'Collection parameters vers 1.118
    'Person - annuitant(0).vers 1.118
    'Person - annuitant(1).vers 1.118
    'Account - asset(0) - checking.vers 1.118 - with LoanObject and enhanced loan
    'Account - asset(1) - house property.vers 1.118 - with PropertyObject
    'Account - IRA(0) - traditional.vers 1.118
    'Insurance - life.vers 1.118
    'Account - pension - defined program.vers 1.118
    'Collection parameters vers 1.119
    'Person - annuitant(0).vers 1.119
    'Person - annuitant(1).vers 1.119
    'Account - asset(0) - checking.vers 1.119 - enhanced report
    'Account - asset(1) - house property.vers 1.119 - with PropertyObject
    'Account - IRA(0) - traditional.vers 1.119
    'Insurance - life.vers 1.119
    'Account - pension - defined program.vers 1.119
    'Collection parameters vers 1.120
    'Person - annuitant(0).vers 1.120
    'Person - annuitant(1).vers 1.120
    'Account - asset(0) - checking.vers 1.120
    'Account - asset(1) - house property.vers 1.120
    'Account - IRA(0) - traditional.vers 1.120
    'Insurance - life.vers 1.120
    'Account - pension - defined program.vers 1.120
    'Collection parameters vers 2.18
    'Person - annuitant(0).vers 2.18
    'Person - annuitant(1).vers 2.18
    'Account - asset(0) - checking.vers 2.18
    'Account - asset(1) - house property.vers 2.18
    'Account - IRA(0) - traditional.vers 2.18
    'Insurance - life.vers 2.18
    'Account - pension defined program.vers 2.18
    'Collection parameters vers 2.19
    'Person - annuitant(0).vers 2.19
    'Person - annuitant(1).vers 2.19
    'Account - asset(0) - checking.vers 2.19
    'Account - asset(1) - checking.vers 2.19
    'Account - asset(2) - house property.vers 2.19
    'Account - IRA(0) - traditional.vers 2.19
    'Insurance - life.vers 2.19
    'Account - pension defined program.vers 2.19
    'Collection parameters vers 2.20
    'Person - annuitant(0).vers 2.20
    'Person - annuitant(1).vers 2.20
    'Account - asset(0) - checking.vers 2.20
    'Account - asset(1) - checking.vers 2.20
    'Account - asset(2) - house property.vers 2.20
    'Account - IRA(0) - traditional.vers 2.20
    'Insurance - life.vers 2.20
    'Account - pension defined program.vers 2.20
    'Collection parameters vers 2.30
    'Person - annuitant(0).vers 2.30
    'Person - annuitant(1).vers 2.30
    'Account - asset(0) - checking.vers 2.30
    'Account - asset(1) - checking.vers 2.30
    'Account - asset(2) - house property.vers 2.30
    'Account - IRA(0) - traditional.vers 2.30
    'Insurance - life.vers 2.30
    'Account - pension defined program.vers 2.30
    'Collection parameters vers 2.35
    'Person - annuitant(0).vers 2.35
    'Person - annuitant(1).vers 2.35
    'Account - asset(0) - checking.vers 2.35
    'Account - asset(1) - checking.vers 2.35
    'Account - asset(2) - house property.vers 2.35
    'Account - IRA(0) - traditional.vers 2.35
    'Insurance - life.vers 2.35
    'Account - pension  defined program.vers 2.35
    'Collection parameters vers 2.38
    'Person - annuitant(0).vers 2.38
    'Person - annuitant(1).vers 2.38
    'Account - asset(0) - checking.vers 2.38
    'Account - asset(1) - checking.vers 2.38
    'Account - asset(2) - house property.vers 2.38
    'Account - IRA(0) - traditional.vers 2.38
    'Insurance - life.vers 2.38
    'Account - pension  defined program.vers 2.38
    'Collection parameters vers 2.41
    'Person - annuitant(0).vers 2.41
    'Person - annuitant(1).vers 2.41
    'Account - asset(0) - checking.vers 2.41
    'Account - asset(1) - checking.vers 2.41
    'Account - asset(2) - house property.vers 2.41
    'Account - IRA(0) - traditional.vers 2.41
    'Insurance - life.vers 2.41
    'Account - pension  defined program.vers 2.41
    'Collection parameters vers 2.42
    'Person - annuitant(0).vers 2.42
    'Person - annuitant(1).vers 2.42
    'Account - asset(0) - checking.vers 2.42
    'Account - asset(1) - checking.vers 2.42
    'Account - asset(2) - house property.vers 2.42
    'Account - IRA(0) - traditional.vers 2.42
    'Insurance - life.vers 2.42
    'Account - pension  defined program.vers 2.42
    'Collection parameters vers 2.44
    'Person - annuitant(0).vers 2.42
    'Person - annuitant(1).vers 2.42
    'Account - asset(0) - checking.vers 2.44
    'Account - asset(1) - checking.vers 2.44
    'Account - asset(2) - house property.vers 2.44
    'Account - IRA(0) - traditional.vers 2.44
    'Account - pension  defined program.vers 2.44
    'Collection parameters vers 2.46
    'Person - annuitant(0).vers 2.46
    'Person - annuitant(1).vers 2.46
    'Account - asset(0) - checking.vers 2.46
    'Account - asset(1) - checking.vers 2.46
    'Account - asset(2) - house property.vers 2.46
    'Account - IRA(0) - traditional.vers 2.46
    'Account - pension  defined program.vers 2.46
    'Collection parameters vers 2.53
    'Person - annuitant(0).vers 2.53
    'Person - annuitant(1).vers 2.53
    'Account - asset(0) - checking.vers 2.53
    'Account - asset(1) - checking.vers 2.53
    'Account - asset(2) - house property.vers 2.53
    'Account - IRA(0) - traditional.vers 2.53
    'Account - pension  defined program.vers 2.53
    'Collection parameters vers 2.58
    'Person - annuitant(0).vers 2.58
    'Person - annuitant(1).vers 2.58
    'Account - asset(0) - checking.vers 2.58
    'Account - asset(1) - checking.vers 2.58
    'Account - asset(2) - house property.vers 2.58
    'Account - IRA(0) - traditional.vers 2.58
    'Account - pension  defined program.vers 2.58

    ObjectsAreSpecification = 1
    ' Each group of three tests is a lexicographic "strictly greater than": a higher major passes;
    ' an equal major passes with a higher minor; equal major and minor pass only with a higher
    ' revision. Only a pass raises the result and moves on to the next triple.
    If VersionMajor >= OBJECTMAJOR1 Then
      If VersionMajor <> OBJECTMAJOR1 Or VersionMinor >= OBJECTMINOR1 Then
        If VersionMajor <> OBJECTMAJOR1 Or VersionMinor <> OBJECTMINOR1 Or VersionRevision > OBJECTREVISION1 Then
          ObjectsAreSpecification = 2
          If VersionMajor >= OBJECTMAJOR2 Then
            If VersionMajor <> OBJECTMAJOR2 Or VersionMinor >= OBJECTMINOR2 Then
              If VersionMajor <> OBJECTMAJOR2 Or VersionMinor <> OBJECTMINOR2 Or VersionRevision > OBJECTREVISION2 Then
                ObjectsAreSpecification = 3
                If VersionMajor >= OBJECTMAJOR3 Then
                  If VersionMajor <> OBJECTMAJOR3 Or VersionMinor >= OBJECTMINOR3 Then
                    If VersionMajor <> OBJECTMAJOR3 Or VersionMinor <> OBJECTMINOR3 Or VersionRevision > OBJECTREVISION3 Then
                      ObjectsAreSpecification = 4
                      If VersionMajor >= OBJECTMAJOR4 Then
                        If VersionMajor <> OBJECTMAJOR4 Or VersionMinor >= OBJECTMINOR4 Then
                          If VersionMajor <> OBJECTMAJOR4 Or VersionMinor <> OBJECTMINOR4 Or VersionRevision > OBJECTREVISION4 Then
                            ObjectsAreSpecification = 5
                            If VersionMajor >= OBJECTMAJOR5 Then
                              If VersionMajor <> OBJECTMAJOR5 Or VersionMinor >= OBJECTMINOR5 Then
                                If VersionMajor <> OBJECTMAJOR5 Or VersionMinor <> OBJECTMINOR5 Or VersionRevision > OBJECTREVISION5 Then
                                  ObjectsAreSpecification = 6
                                  If VersionMajor >= OBJECTMAJOR6 Then
                                    If VersionMajor <> OBJECTMAJOR6 Or VersionMinor >= OBJECTMINOR6 Then
                                      If VersionMajor <> OBJECTMAJOR6 Or VersionMinor <> OBJECTMINOR6 Or VersionRevision > OBJECTREVISION6 Then
                                        ObjectsAreSpecification = 7
                                        If VersionMajor >= OBJECTMAJOR7 Then
                                          If VersionMajor <> OBJECTMAJOR7 Or VersionMinor >= OBJECTMINOR7 Then
                                            If VersionMajor <> OBJECTMAJOR7 Or VersionMinor <> OBJECTMINOR7 Or VersionRevision > OBJECTREVISION7 Then
                                              ObjectsAreSpecification = 8
                                              If VersionMajor >= OBJECTMAJOR8 Then
                                                If VersionMajor <> OBJECTMAJOR8 Or VersionMinor >= OBJECTMINOR8 Then
                                                  If VersionMajor <> OBJECTMAJOR8 Or VersionMinor <> OBJECTMINOR8 Or VersionRevision > OBJECTREVISION8 Then
                                                    ObjectsAreSpecification = 9
                                                    If VersionMajor >= OBJECTMAJOR9 Then
                                                      If VersionMajor <> OBJECTMAJOR9 Or VersionMinor >= OBJECTMINOR9 Then
                                                        If VersionMajor <> OBJECTMAJOR9 Or VersionMinor <> OBJECTMINOR9 Or VersionRevision > OBJECTREVISION9 Then
                                                          ObjectsAreSpecification = 10
                                                          If VersionMajor >= OBJECTMAJOR10 Then
                                                            If VersionMajor <> OBJECTMAJOR10 Or VersionMinor >= OBJECTMINOR10 Then
                                                              If VersionMajor <> OBJECTMAJOR10 Or VersionMinor <> OBJECTMINOR10 Or VersionRevision > OBJECTREVISION10 Then
                                                                ObjectsAreSpecification = 11
                                                                If VersionMajor >= OBJECTMAJOR11 Then
                                                                  If VersionMajor <> OBJECTMAJOR11 Or VersionMinor >= OBJECTMINOR11 Then
                                                                    If VersionMajor <> OBJECTMAJOR11 Or VersionMinor <> OBJECTMINOR11 Or VersionRevision > OBJECTREVISION11 Then
                                                                      ObjectsAreSpecification = 12
                                                                      If VersionMajor >= OBJECTMAJOR12 Then
                                                                        If VersionMajor <> OBJECTMAJOR12 Or VersionMinor >= OBJECTMINOR12 Then
                                                                          If VersionMajor <> OBJECTMAJOR12 Or VersionMinor <> OBJECTMINOR12 Or VersionRevision > OBJECTREVISION12 Then
                                                                            ObjectsAreSpecification = 13
                                                                            If VersionMajor >= OBJECTMAJOR13 Then
                                                                              If VersionMajor <> OBJECTMAJOR13 Or VersionMinor >= OBJECTMINOR13 Then
                                                                                If VersionMajor <> OBJECTMAJOR13 Or VersionMinor <> OBJECTMINOR13 Or VersionRevision > OBJECTREVISION13 Then
                                                                                  ObjectsAreSpecification = 14
                                                                                  If VersionMajor >= OBJECTMAJOR14 Then
                                                                                    If VersionMajor <> OBJECTMAJOR14 Or VersionMinor >= OBJECTMINOR14 Then
                                                                                      If VersionMajor <> OBJECTMAJOR14 Or VersionMinor <> OBJECTMINOR14 Or VersionRevision > OBJECTREVISION14 Then
                                                                                        ObjectsAreSpecification = 15
                                                                                        If VersionMajor >= OBJECTMAJOR15 Then
                                                                                          If VersionMajor <> OBJECTMAJOR15 Or VersionMinor >= OBJECTMINOR15 Then
                                                                                            ' Passing this last test assigns nothing, which caps
                                                                                            ' the result at 15 even for versions above 2.0.58.
                                                                                            If VersionMajor <> OBJECTMAJOR15 Or VersionMinor <> OBJECTMINOR15 Or VersionRevision > OBJECTREVISION15 Then
                                                                                              'Last version
                                                                                            End If
                                                                                          End If
                                                                                        End If
                                                                                      End If
                                                                                    End If
                                                                                  End If
                                                                                End If
                                                                              End If
                                                                            End If
                                                                          End If
                                                                        End If
                                                                      End If
                                                                    End If
                                                                  End If
                                                                End If
                                                              End If
                                                            End If
                                                          End If
                                                        End If
                                                      End If
                                                    End If
                                                  End If
                                                End If
                                              End If
                                            End If
                                          End If
                                        End If
                                      End If
                                    End If
                                  End If
                                End If
                              End If
                            End If
                          End If
                        End If
                      End If
                    End If
                  End If
                End If
              End If
            End If
          End If
        End If
      End If
    End If
  End Function

  ''' <summary>
  ''' Resets the shared path and offset before opening, so offsets in later error messages count
  ''' from the start of this file. The fileNumber argument returns the FreeFile handle to the
  ''' caller. Binary mode lets each FileGet read raw bytes in sequence, sized by the type of its
  ''' target variable. On any exception a message is shown and the function returns False, its
  ''' default value.
  ''' </summary>
  Private Function OpenVB6ArchiveFile(ByVal FileName As String, ByRef fileNumber As Integer) As Boolean
    Const ProcedureName As String = "ReadVB6Archive.OpenVB6ArchiveFile"
    Try
      FilePathName = FileName
      FilePosition = 0
      fileNumber = FreeFile()
      FileOpen(fileNumber, FileName, OpenMode.Binary)
      OpenVB6ArchiveFile = True

    Catch ex As ForecasterException
      Dim Message As String = ex.Message
      If ex.InnerException IsNot Nothing Then
        Message = ex.InnerException.Message & vbNewLine & Message
      End If
      ShowMsgBox(Message, vbExclamation, "Forecaster", MessageBoxButtons.OK)

    Catch ex As ApplicationException
      ExceptionManager.Publish(ex)
      ShowMsgBox(ex.Message, vbCritical, "Forecaster", MessageBoxButtons.OK)

    Catch ex As Exception
      ExceptionManager.Publish(ex)
      ShowMsgBox(ex.Message, vbCritical, "Forecaster", MessageBoxButtons.OK)

    End Try

  End Function
  ''' <summary>
  ''' Returns True only when all seven collections are read without an exception. The order is
  ''' parameters, persons, annuities, accounts, insurances, IRAs, then pensions, and it has to match
  ''' the order of the records in the file because nothing in the stream names the collection that
  ''' follows. If the open fails, the function returns False before the Try block, so there is no
  ''' file to close.
  ''' </summary>
  Friend Function BuildObjectsFromVB6ArchiveFile(ByVal FileName As String) As Boolean
    Const ProcedureName As String = "ReadVB6Archive.BuildObjectsFromVB6ArchiveFile"
    Dim CollectionItemCount As Integer 'the number of items connected to the collection containing a count
    Dim ArrayUpperBound As Integer
    Dim Index As Integer
    Dim Item As PlanItem
    Dim LocalBuildObjectsFromVB6ArchiveFile As Boolean = False
    Dim fileNumber As Integer

    If Not OpenVB6ArchiveFile(FileName, fileNumber) Then Return (False)

    Try
      ' The file begins with one array marker before the first count; its bound is read only to
      ' move past it.
      ReadArrayUpperBound(fileNumber, ArrayUpperBound)
      ReadCollectionCount(fileNumber, CollectionItemCount)
      ' Every item is preceded by an array marker. Its bound is read and then ignored, because
      ' each item's ReadVB6Properties decides for itself how many properties it reads.
      For Index = 1 To CollectionItemCount 'Read parameters first
        ReadArrayUpperBound(fileNumber, ArrayUpperBound)
        ' Item is cleared before each call so that no earlier item is passed into AddNewItem.
        Item = Nothing
        ParametersCollection.AddNewItem(Item).ReadVB6Properties(fileNumber)
      Next Index

      ReadCollectionCount(fileNumber, CollectionItemCount)
      For Index = 1 To CollectionItemCount 'Read persons
        ReadArrayUpperBound(fileNumber, ArrayUpperBound)
        Item = Nothing
        Persons.AddNewItem(Item).ReadVB6Properties(fileNumber)
      Next Index

      ReadCollectionCount(fileNumber, CollectionItemCount)
      For Index = 1 To CollectionItemCount 'Read annuities
        ReadArrayUpperBound(fileNumber, ArrayUpperBound)
        Item = Nothing
        Annuities.AddNewItem(Item).ReadVB6Properties(fileNumber)
      Next Index

      ReadCollectionCount(fileNumber, CollectionItemCount)
      For Index = 1 To CollectionItemCount 'Read accounts
        ReadArrayUpperBound(fileNumber, ArrayUpperBound)
        Item = Nothing
        Accounts.AddNewItem(Item).ReadVB6Properties(fileNumber)
      Next Index

      ReadCollectionCount(fileNumber, CollectionItemCount)
      For Index = 1 To CollectionItemCount 'Read Insurances
        ReadArrayUpperBound(fileNumber, ArrayUpperBound)
        Item = Nothing
        Insurances.AddNewItem(Item).ReadVB6Properties(fileNumber)
      Next Index

      ReadCollectionCount(fileNumber, CollectionItemCount)
      For Index = 1 To CollectionItemCount 'Read IRAs
        ReadArrayUpperBound(fileNumber, ArrayUpperBound)
        Item = Nothing
        IRAs.AddNewItem(Item).ReadVB6Properties(fileNumber)
      Next Index

      ReadCollectionCount(fileNumber, CollectionItemCount)
      For Index = 1 To CollectionItemCount 'Read Pensions
        ReadArrayUpperBound(fileNumber, ArrayUpperBound)
        Item = Nothing
        Pensions.AddNewItem(Item).ReadVB6Properties(fileNumber)
      Next Index

      ' Set only after every loop has finished. A malformed record throws out of the loops and
      ' leaves this False.
      LocalBuildObjectsFromVB6ArchiveFile = True

    Catch ex As ForecasterException
      Dim Message As String = "Error Reading VB6 Archive File" & vbNewLine & ex.Message
      If ex.InnerException IsNot Nothing Then
        Message = ex.InnerException.Message & vbNewLine & Message
      End If
      ShowMsgBox(Message, vbExclamation, "Forecaster", MessageBoxButtons.OK)

    Catch ex As ApplicationException
      ExceptionManager.Publish(ex)
      ShowMsgBox(ex.Message, vbCritical, "Forecaster", MessageBoxButtons.OK)

    Catch ex As Exception
      ExceptionManager.Publish(ex)
      ShowMsgBox(ex.Message, vbCritical, "Forecaster", MessageBoxButtons.OK)

    Finally
      ' Closes the handle whether or not reading succeeded.
      FileClose(fileNumber)
    End Try
    BuildObjectsFromVB6ArchiveFile = LocalBuildObjectsFromVB6ArchiveFile
  End Function

  'Store and read Planitems
  Friend Sub ReadAccountInstructions(ByVal fileNumber As Integer, ByRef ParentAccount As PlanItem)
    ' Replaces the account's five sub-lists with new empty ones and then fills each from the file,
    ' in this order: beneficiaries, payins, payouts, transfers, deposits. Each list in the file is
    ' a count record followed by one array marker and one item record per entry. A count of zero
    ' leaves that list empty, and any items the account held before are discarded.
    Const ProcedureName As String = "ReadVB6Archive.ReadAccountInstructions"
    Dim ArrayUpperBound As Integer
    Dim Index As Integer
    Dim ItemCount As Integer
    Dim Item As PlanItem

    ' Each list is created with a name and True and then pointed back at the account before any
    ' item is added to it.
    ParentAccount.Beneficiaries = New PlanItem("beneficiary", True)
    ParentAccount.Beneficiaries.Parent = ParentAccount
    ReadCollectionCount(fileNumber, ItemCount)
    For Index = 1 To ItemCount
      ReadArrayUpperBound(fileNumber, ArrayUpperBound)
      Item = Nothing
      ParentAccount.Beneficiaries.AddNewItem(Item).ReadVB6Properties(fileNumber)
    Next Index

    ParentAccount.Payins = New PlanItem("cost", True)
    ParentAccount.Payins.Parent = ParentAccount
    ReadCollectionCount(fileNumber, ItemCount)
    For Index = 1 To ItemCount
      ReadArrayUpperBound(fileNumber, ArrayUpperBound)
      Item = Nothing
      ParentAccount.Payins.AddNewItem(Item).ReadVB6Properties(fileNumber)
    Next Index

    ParentAccount.Payouts = New PlanItem("withdrawal", True)
    ParentAccount.Payouts.Parent = ParentAccount
    ReadCollectionCount(fileNumber, ItemCount)
    For Index = 1 To ItemCount
      ReadArrayUpperBound(fileNumber, ArrayUpperBound)
      Item = Nothing
      ParentAccount.Payouts.AddNewItem(Item).ReadVB6Properties(fileNumber)
    Next Index

    ParentAccount.Transfers = New PlanItem("transfer", True)
    ParentAccount.Transfers.Parent = ParentAccount
    ReadCollectionCount(fileNumber, ItemCount)
    For Index = 1 To ItemCount
      ReadArrayUpperBound(fileNumber, ArrayUpperBound)
      Item = Nothing
      ParentAccount.Transfers.AddNewItem(Item).ReadVB6Properties(fileNumber)
    Next Index

    ParentAccount.Deposits = New PlanItem("deposit", True)
    ParentAccount.Deposits.Parent = ParentAccount
    ReadCollectionCount(fileNumber, ItemCount)
    For Index = 1 To ItemCount
      ReadArrayUpperBound(fileNumber, ArrayUpperBound)
      Item = Nothing
      ParentAccount.Deposits.AddNewItem(Item).ReadVB6Properties(fileNumber)
    Next Index
  End Sub

  ''' <summary>
  ''' An array marker is a four-byte integer of 8192 or more, followed by a four-byte upper bound
  ''' that is returned through the ByRef argument. For example, a marker of 8204 (vbArray plus
  ''' vbVariant) is accepted. A smaller marker means the stream is out of step, so everything built
  ''' so far is discarded and a ForecasterException is thrown.
  ''' </summary>
  Private Sub ReadArrayUpperBound(ByVal filenumber As Integer, ByRef ArrayUpperBound As Integer)
    Const ProcedureName As String = "ReadVB6Archive.ReadArrayUpperBound"
    Dim ItemType As Integer
    FileGet(filenumber, ItemType)
    FilePosition += 4
    If ItemType >= VB6VariantType.vbArray Then      'We have an array
      FileGet(filenumber, ArrayUpperBound)
      FilePosition += 4                             '4 bytes is all of an array size
    Else
      ' Clearing the collections before throwing keeps a half-read archive from leaving partial
      ' data behind.
      RemoveAllObjects()
      Throw New ForecasterException("File: " & FilePathName & vbNewLine & "Error1 in BuildObjectsFromVB6ArchiveFile. Not at an Array flag at file position=x" & Hex(FilePosition))
    End If
  End Sub

  ''' <summary>
  ''' A count record is a four-byte marker below 8192, then the two-byte type code 3 (vbLong), then
  ''' a four-byte count. For example, bytes giving marker 0, type 3 and value 7 return 7. A type of
  ''' 2 or an array marker at this point fails and throws. The offset shown in the error already
  ''' includes the bytes consumed before the failure.
  ''' </summary>
  Private Sub ReadCollectionCount(ByVal filenumber As Integer, ByRef CollectionCount As Integer)
    Const ProcedureName As String = "ReadVB6Archive.ReadCollectionCount"
    Dim ItemType As Integer
    FileGet(filenumber, ItemType)
    FilePosition += 4
    If ItemType < VB6VariantType.vbArray Then      'If Not an Array
      Dim VB6variant As Short
      FileGet(filenumber, VB6variant)
      FilePosition += 2
      ' Only a Long type code is accepted; an Integer-typed count is rejected even if its value
      ' would fit.
      If VB6variant = VB6VariantType.vbLong Then    '3 stored if we have a collection count
        FileGet(filenumber, CollectionCount)        'Get the count
        FilePosition += 4                           '4 bytes is all of a collection count
        Exit Sub
      End If
    End If
    RemoveAllObjects()
    Throw New ForecasterException("File: " & FilePathName & vbNewLine & "Error2 in BuildObjectsFromVB6ArchiveFile. Not at a collection count at file position=x" & Hex(FilePosition))
  End Sub

  'Reading a property value

  Friend Function GetProperty(ByVal fileNumber As Integer, ByRef outProperty As Decimal) As Decimal
    Const ProcedureName As String = "ReadVB6Archive.GetProperty"
    ' Currency is stored as an eight-byte integer scaled by 10,000, so a raw 1234500 becomes
    ' 123.45. The division is done in Double before the conversion to Decimal.
    TestFilePosition(fileNumber, VB6VariantType.vbCurrency)
    Dim currencyValue As Long
    FileGet(fileNumber, currencyValue)
    FilePosition += 8
    outProperty = CDec(currencyValue / 10000.0)
    GetProperty = outProperty
  End Function

  Friend Function GetProperty(ByVal fileNumber As Integer, ByRef outProperty As Single) As Single
    Const ProcedureName As String = "ReadVB6Archive.GetProperty"
    ' A Single property takes four bytes after its marker and type code.
    TestFilePosition(fileNumber, VB6VariantType.vbSingle)
    FileGet(fileNumber, outProperty)
    FilePosition += 4
    GetProperty = outProperty
  End Function

  Friend Function GetProperty(ByVal fileNumber As Integer, ByRef outProperty As String) As String
    Const ProcedureName As String = "ReadVB6Archive.GetProperty"
    ' After the marker and type code 8 comes a two-byte length, then that many bytes decoded as
    ' UTF-7. A length of 0 gives an empty string and reads nothing more. A negative length takes
    ' the same branch and consumes no bytes either.
    Dim utf7 As New UTF7Encoding
    Dim buffer() As Byte
    Dim bytesCount As Short
    TestFilePosition(fileNumber, VB6VariantType.vbString)
    FileGet(fileNumber, bytesCount)
    FilePosition += 2
    If bytesCount > 0 Then
      ' ReDim to length minus 1 gives exactly length bytes, and FileGet fills the whole array. For
      ' example, a length of 5 gives a buffer indexed 0 to 4 and advances the offset by 5.
      ReDim buffer(bytesCount - 1)
      FileGet(fileNumber, buffer)
      FilePosition += bytesCount
      outProperty = utf7.GetString(buffer)
    Else
      outProperty = ""
    End If
    GetProperty = outProperty
  End Function
  Friend Function GetProperty(ByVal fileNumber As Integer, ByRef outProperty As Boolean) As Boolean
    Const ProcedureName As String = "ReadVB6Archive.GetProperty"
    ' A Boolean is stored in two bytes, and any nonzero value, including the usual -1, maps to
    ' True.
    TestFilePosition(fileNumber, VB6VariantType.vbBoolean)
    Dim VB6variant As Short
    FileGet(fileNumber, VB6variant)
    FilePosition += 2
    outProperty = (VB6variant <> 0)
    GetProperty = outProperty
  End Function

  Friend Function GetProperty(ByVal fileNumber As Integer, ByRef outProperty As Short) As Short
    Const ProcedureName As String = "ReadVB6Archive.GetProperty"
    ' A two-byte signed integer property.
    TestFilePosition(fileNumber, VB6VariantType.vbInteger)
    FileGet(fileNumber, outProperty)
    FilePosition += 2
    GetProperty = outProperty
  End Function

  Friend Function GetProperty(ByVal fileNumber As Integer, ByRef outProperty As Date) As Date
    Const ProcedureName As String = "ReadVB6Archive.GetProperty"
    ' A date property takes eight bytes after its marker and type code.
    TestFilePosition(fileNumber, VB6VariantType.vbDate)
    FileGet(fileNumber, outProperty)
    FilePosition += 8
    GetProperty = outProperty
  End Function

  ''' <summary>
  ''' Consumes the six-byte header that comes before every scalar property: a four-byte marker that
  ''' must be below 8192, then a two-byte type code that must equal the one the caller expects.
  ''' Either mismatch discards all objects and throws. If the call returns, the result is always
  ''' True. In the first error the offset shown points at the marker; in the second it points at the
  ''' type code, because the offset is advanced only after each check.
  ''' </summary>
  Private Function TestFilePosition(ByVal fileNumber As Integer, ByVal ExpectedItemType As VB6VariantType) As Boolean
    Const ProcedureName As String = "ReadVB6Archive.TestFilePosition"
    Dim ActualItemType As Integer
    Dim propVarType As Short
    FileGet(fileNumber, ActualItemType)
    If ActualItemType >= VB6VariantType.vbArray Then
      RemoveAllObjects()
      Throw New ForecasterException("File: " & FilePathName & vbNewLine & "Error3 in BuildObjectsFromVB6ArchiveFile. Not at a property at file position=x" & Hex(FilePosition))
    End If
    FilePosition += 4
    FileGet(fileNumber, propVarType)
    If propVarType <> ExpectedItemType Then
      RemoveAllObjects()
      Throw New ForecasterException("File: " & FilePathName & vbNewLine & "Error4 in BuildObjectsFromVB6ArchiveFile. Not at a property at file position=x" & Hex(FilePosition))
    End If
    FilePosition += 2
    Return (True)
  End Function


  'Legacy code to 'read past' legacy code objects (PlanBeneficiaries, PlanCostBases, PlanWidrawals, PlanTransfers, PlanDeposits
  Private Sub ReadInstructions(ByVal fileNumber As Integer)
    ' Skips five consecutive lists without building any objects. Each list is a count record
    ' followed, per entry, by an array marker and that entry's properties.
    Const PropertyCountsAccounts As Integer = 10

    For listIndex As Integer = 1 To 5     'Read 5 lists (Accounts, Insurance, IRAs, Pensions)not PlanItems

      '**Read objects not needed for forecaster 4****************
      '     Will only add property values if these values are not the current or default value

      '1          Get property list count, bypassed by ReadItem(...)   [accounts have 5 lists]
      Dim listCount As Integer = ReadItem(fileNumber, FileReadOperation.readCollectionCount)
      Dim PropertyIndex As Integer, listItemIndex As Integer, listPropertyCount As Integer

      ' The marker's value is a zero-based upper bound, so adding 1 gives the number of properties
      ' to skip. For example, a bound of 4 means 5 properties.
      For listItemIndex = 1 To listCount    '2...                             'Read list objects
        '2          Get list item Property count, bypassed by ReadItem(...)
        listPropertyCount = ReadItem(fileNumber, FileReadOperation.readArrayFlag)

        '3...                                                                'Read each list object's property value
        'read properties, bypassed by ReadItem(...)
        ReadItem(fileNumber, FileReadOperation.readProperties, listPropertyCount + 1)

      Next listItemIndex     '   Read next account property
    Next listIndex
  End Sub

  ''' <summary>
  ''' For the two marker operations, returns the count or upper bound that was read. Every other
  ''' operation skips PropertyCount properties and returns the function's default, 0. On a malformed
  ''' record it shows a message and ends the whole application with End, instead of throwing as the
  ''' readers used by BuildObjectsFromVB6ArchiveFile do.
  ''' </summary>
  Private Function ReadItem(ByVal fileNumber As Integer, ByVal Operation As Integer, Optional ByVal PropertyCount As Integer = 0) As Integer
    Const ProcedureName As String = "ReadVB6Archive.ReadItem"
    Dim utf7 As New UTF7Encoding
    Dim byteCount As Short
    Dim InstructionCount As Integer, tempInstructionCount As Integer, ClassIndex As Integer

    Dim p2Int As Integer
    Select Case Operation

      ' This has the same layout check as ReadArrayUpperBound, but the bound is returned directly.
      Case FileReadOperation.readArrayFlag
        Dim ItemType As Integer
        FileGet(fileNumber, ItemType)
        FilePosition += 4
        If ItemType >= VB6VariantType.vbArray Then      'We have an array
          FileGet(fileNumber, p2Int)
          FilePosition += 4
          Return (p2Int)
        Else
          MyMsgBox("Error-not positioned at an Array flag", MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
          End
        End If

      ' This has the same layout check as ReadCollectionCount: a marker below 8192, type code 3,
      ' then a four-byte count.
      Case FileReadOperation.readCollectionCount
        Dim ItemType As Integer
        FileGet(fileNumber, ItemType)
        FilePosition += 4
        If ItemType < VB6VariantType.vbArray Then      'If Not an Array
          Dim VB6variant As Short
          FileGet(fileNumber, VB6variant)
          FilePosition += 2
          If VB6variant = VB6VariantType.vbLong Then    '3 stored if we have a collection count
            FileGet(fileNumber, p2Int)
            FilePosition += 4
            Return (p2Int)
          Else
            MyMsgBox("Error-not positioned at a collection count", MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
            End
          End If
        Else
          MyMsgBox("Error-not positioned at a collection count", MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
          End
        End If

      ' All the property-skipping operations from readParameter to readProperties behave the same
      ' way; they differ only in the value passed in.
      Case FileReadOperation.readParameter
        For ClassIndex = 1 To PropertyCount
          ReadProperty(fileNumber)
        Next ClassIndex

      Case FileReadOperation.readPerson
        For ClassIndex = 1 To PropertyCount
          ReadProperty(fileNumber)
        Next ClassIndex

      Case FileReadOperation.readAnnuity
        For ClassIndex = 1 To PropertyCount
          ReadProperty(fileNumber)
        Next ClassIndex

      Case FileReadOperation.readAsset
        For ClassIndex = 1 To PropertyCount
          ReadProperty(fileNumber)
        Next ClassIndex

      Case FileReadOperation.readInsurance
        For ClassIndex = 1 To PropertyCount
          ReadProperty(fileNumber)
        Next ClassIndex

      Case FileReadOperation.readIRA
        For ClassIndex = 1 To PropertyCount
          ReadProperty(fileNumber)
        Next ClassIndex

      Case FileReadOperation.readPension
        For ClassIndex = 1 To PropertyCount
          ReadProperty(fileNumber)
        Next ClassIndex

      Case FileReadOperation.readProperties        'Default for reading PlanItems bypassed from ReadVB6Properties([planitemName] As String, ByVal fileNumber As Integer)
        For ClassIndex = 1 To PropertyCount
          ReadProperty(fileNumber)
        Next ClassIndex

    End Select
  End Function

  ''' <summary>
  ''' Reads one complete property record of any handled type and keeps nothing. It only advances the
  ''' file and FilePosition by the record's full size. An array marker, or a type whose size is not
  ''' handled here, ends the application, because without the size the next record cannot be found.
  ''' </summary>
  Private Sub ReadProperty(ByVal fileNumber As Integer)
    Const ProcedureName As String = "ReadVB6Archive.ReadProperty"
    Dim utf7 As New UTF7Encoding
    Dim buffer() As Byte
    Dim bytesCount As Short
    Dim itemType As Short
    Dim p2Int16 As Short
    Dim p2Int As Integer
    Dim p2Long As Long
    Dim p2Single As Single
    Dim p2Double As Double
    Dim p5Date As Date

    Dim ItemArrayFlag As Integer
    FileGet(fileNumber, ItemArrayFlag)
    FilePosition += 4
    ' A property marker must be below 8192; an array flag here means the stream is out of step.
    If ItemArrayFlag >= VB6VariantType.vbArray Then        'If an array
      MyMsgBox("Error-not positioned at a property", MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
      End
      Exit Sub
    End If
    FileGet(fileNumber, itemType)   'get the property's value type
    FilePosition += 2
    Select Case itemType
      ' Each branch reads a variable of the stored width, so the file pointer moves by 2, 4 or 8
      ' bytes to match the increment on FilePosition.
      Case VB6VariantType.vbInteger
        FileGet(fileNumber, p2Int16)
        FilePosition += 2
      Case VB6VariantType.vbLong
        FileGet(fileNumber, p2Int)
        FilePosition += 4
      Case VB6VariantType.vbSingle
        FileGet(fileNumber, p2Single)
        FilePosition += 4
      Case VB6VariantType.vbDouble
        FileGet(fileNumber, p2Double)
        FilePosition += 8
      Case VB6VariantType.vbCurrency
        FileGet(fileNumber, p2Long)
        FilePosition += 8
        Dim value As Decimal = CDec(p2Long / 10000.0)
      Case VB6VariantType.vbDate
        FileGet(fileNumber, p5Date)
        FilePosition += 8
      ' Strings have the same layout as in the string GetProperty overload. The bytes are read
      ' only to move past them, and a length of zero or less consumes nothing after the prefix.
      Case VB6VariantType.vbString
        FileGet(fileNumber, bytesCount)
        FilePosition += 2
        If bytesCount > 0 Then
          ReDim buffer(bytesCount - 1)
          FileGet(fileNumber, buffer)
          FilePosition += bytesCount
        End If
      Case VB6VariantType.vbBoolean
        FileGet(fileNumber, p2Int16)
        FilePosition += 2
      ' Any other code, such as vbNull, vbObject, vbError or vbByte, ends the program because this
      ' routine cannot tell how many bytes to skip.
      Case Else
        MyMsgBox("Unhandled case, VB6VariantType = " & CStr(itemType), MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
        End
    End Select
  End Sub
End Module
