Option Explicit On


''' <summary>
''' While DoTestBaseSampleFiles is True, Trace, TraceDR, TraceOpened, TraceClosed and the error-log
''' routines exit at once. It defaults to True.
''' </summary>
Module TestBaseSampleFiles
    ' Procedure to test Garsaria base sample files
    Public BaseSampleFileName As String
    Public BaseSampleFileData As String
    Public DoTestBaseSampleFiles As Boolean = True
    ''' <summary>
    ''' Each listed sample is loaded twice, and the forecast is run twice per load. All six results
    ''' must match the first run. The first failing file ends the loop.
    ''' </summary>
    Public Sub TestBaseSampleFilesNow()
        ' attempt to load all base sample files in the Samples dir
        ' Test the program with all base sample files
        Try
            Dim aList As New ArrayList
            Dim ErrorMsg = ""
            ' CHANGE THIS VARIABLE ACCORDING TO INSTALLATION
            Dim SourceFolder As String = "C:\Users\DevUser\Dropbox\Projects\Garsaria\Garsaria\Forecaster\Samples\"
            Dim sourceInventoryFile As String = "C:\Users\DevUser\Dropbox\Projects\Garsaria\GarsariaFileNames.txt"
            ' Each name is appended directly to SourceFolder, so the folder string must end with a
            ' separator.
            Dim BaseSampleFiles() As String = FileLoad.GetFileNames(sourceInventoryFile)
            Dim filePath As String
            ' These are reassigned for every file, so each file is compared only with its own
            ' first run.
            Dim FirstEstateTax As Decimal = 0D
            Dim FirstEstateBequests As Decimal = 0D
            Dim FirstLifeTimeGifts As Decimal = 0D
            Dim FirstInsurancePremiums As Decimal = 0D
            Dim FirstInsurancePayouts As Decimal = 0D
            For I = 0 To BaseSampleFiles.Length - 1
                BaseSampleFileName = BaseSampleFiles(I).ToString
                filePath = SourceFolder & BaseSampleFileName
                BaseSampleFileData = FileLoad.LoadFile(filePath)
                ' The format is chosen by prefix alone: "PD94" is decoded and "<?xml" is used as
                ' is. Anything else fails.
                If Left(BaseSampleFileData, 4) = "PD94" Then
                    ' Need to decode this file.
                    BaseSampleFileData = Security.DecodeString(BaseSampleFileData)
                ElseIf Left(BaseSampleFileData, 5) = "<?xml" Then
                    ' it is an XML file - assume it has already been decoded.
                    ' block only allowed for readability-no action needed.
                Else
                    ' We do not know what kind of file this is.
                    ErrorMsg = "Fail: " & BaseSampleFileName & " is an unrecognized format."
                    If InDevEnv() Then
                        ' Continuing from Stop goes on to build the plan from the unrecognized
                        ' data.
                        Stop
                    Else
                        Throw New ForecasterException(ErrorMsg)
                    End If
                End If
                ' start test 1: process the file normally
                Console.WriteLine(vbCrLf & "Test: " & filePath)
                ' first Load
                Console.WriteLine("Test: The first file Load")
                ' first BuildPlanObjectsFromXml 
                Console.WriteLine("Test: BuildPlanObjectsFromXml ")
                FormMDI.BuildPlanObjectsFromXml(BaseSampleFileData, BaseSampleFileName, True)
                aList.Clear()
                ' A non-empty list means the plan needed conversion. Here that is a failure,
                ' whereas TestEachFile only logs it.
                aList = ConvertAssetTaxParametersToParamChanges()
                If aList.Count > 0 Then
                    ' This case is not longer used and will not Load without problems.
                    ErrorMsg = "Fail: " & BaseSampleFileName & " was updated to a new internal data format."
                    If InDevEnv() Then
                        Stop
                    Else
                        Throw New ForecasterException(ErrorMsg)
                    End If
                End If
                ' Save these results
                ' first Load, first CalculateForecast
                Console.WriteLine("Test: 1st Load, first CalculateForecast ")
                ' The results are read afterwards from the TestResult fields set by the forecast.
                Dim SuccessStatus = FormMDI.CalculateForecast(True)
                If Not SuccessStatus Then
                    ErrorMsg = "Fail: " & BaseSampleFileName & " unsuccessful first CalculateForecast."
                    If InDevEnv() Then
                        Stop
                    Else
                        Throw New ForecasterException(ErrorMsg)
                    End If
                End If
                ' preserve these values
                FirstInsurancePayouts = TestResultInsurancePayouts
                FirstInsurancePremiums = TestResultInsurancePremiums
                FirstLifeTimeGifts = TestResultLifeTimeGifts
                FirstEstateBequests = TestResultEstateBequests
                FirstEstateTax = TestResultEstateTax
                Dim FirstResidualEstate As Decimal = TestResultResidualEstate
                ' repeat calculation again after loop through Load, first CalculateForecast
                ' first Load, second CalculateForecast 
                Console.WriteLine("Test: 1st Load, second CalculateForecast ")
                ' A second run without reloading checks that one forecast leaves no state that
                ' changes the next.
                SuccessStatus = FormMDI.CalculateForecast(True)

                If Not SuccessStatus Then
                    ErrorMsg = "Fail: " & BaseSampleFileName & " unsuccessful second CalculateForecast."
                    If InDevEnv() Then
                        Stop
                    Else
                        Throw New ForecasterException(ErrorMsg)
                    End If
                End If
                If FirstResidualEstate <> TestResultResidualEstate _
                OrElse FirstEstateTax <> TestResultEstateTax _
                OrElse FirstEstateBequests <> TestResultEstateBequests _
                OrElse FirstLifeTimeGifts <> TestResultLifeTimeGifts _
                OrElse FirstInsurancePremiums <> TestResultInsurancePremiums _
                OrElse FirstInsurancePayouts <> TestResultInsurancePayouts Then
                    ' there is a repeatability problem here
                    ErrorMsg = "Fail: " & BaseSampleFileName & " result missmatch after second CalculateForecast."
                    If InDevEnv() Then Stop Else Throw New ForecasterException(ErrorMsg)
                End If

                ' Second Load of file by itself 
                Console.WriteLine("Test: The second file Load ")

                ' second BuildPlanObjectsFromXml 
                Console.WriteLine("Test: BuildPlanObjectsFromXml ")
                ' Rebuilding from the same decoded data checks that loading resets all plan state.
                FormMDI.BuildPlanObjectsFromXml(BaseSampleFileData, BaseSampleFileName, True)
                aList.Clear()
                aList = ConvertAssetTaxParametersToParamChanges()
                If aList.Count > 0 Then
                    ' This case is not longer used and will not Load without problems.
                    ErrorMsg = "Fail: " & BaseSampleFileName & " was updated to a new internal data format."
                    If InDevEnv() Then
                        Stop
                    Else
                        Throw New ForecasterException(ErrorMsg)
                    End If
                End If
                ' Compare these results  with previous Load
                ' second Load, first CalculateForecast 
                Console.WriteLine("Test: 2nd Load, first CalculateForecast ")
                SuccessStatus = FormMDI.CalculateForecast(True)

                If Not SuccessStatus Then
                    ErrorMsg = "Fail: " & BaseSampleFileName & " unsuccessful first CalculateForecast."
                    If InDevEnv() Then
                        Stop
                    Else
                        Throw New ForecasterException(ErrorMsg)
                    End If
                End If
                If FirstResidualEstate <> TestResultResidualEstate _
                OrElse FirstEstateTax <> TestResultEstateTax _
                OrElse FirstEstateBequests <> TestResultEstateBequests _
                OrElse FirstLifeTimeGifts <> TestResultLifeTimeGifts _
                OrElse FirstInsurancePremiums <> TestResultInsurancePremiums _
                OrElse FirstInsurancePayouts <> TestResultInsurancePayouts Then
                    ' there is a repeatability problem here
                    ErrorMsg = "Fail: " & BaseSampleFileName & " result missmatch after 2nd load, first CalculateForecast."
                    If InDevEnv() Then Stop Else Throw New ForecasterException(ErrorMsg)
                End If
                ' repeat calculation again after new Load
                ' second Load, second CalculateForecast 
                Console.WriteLine("Test: 2nd Load, second CalculateForecast ")
                SuccessStatus = FormMDI.CalculateForecast(True)

                If Not SuccessStatus Then
                    ErrorMsg = "Fail: " & BaseSampleFileName & " unsuccessful second CalculateForecast."
                    If InDevEnv() Then
                        Stop
                    Else
                        Throw New ForecasterException(ErrorMsg)
                    End If
                End If

                If FirstResidualEstate <> TestResultResidualEstate _
                OrElse FirstEstateTax <> TestResultEstateTax _
                OrElse FirstEstateBequests <> TestResultEstateBequests _
                OrElse FirstLifeTimeGifts <> TestResultLifeTimeGifts _
                OrElse FirstInsurancePremiums <> TestResultInsurancePremiums _
                OrElse FirstInsurancePayouts <> TestResultInsurancePayouts Then
                    ' there is a repeatability problem here
                    ErrorMsg = "Fail: " & BaseSampleFileName & " result missmatch after 2nd load, second CalculateForecast."
                    If InDevEnv() Then Stop Else Throw New ForecasterException(ErrorMsg)
                End If
            Next ' next file
        Catch ex As Exception
            ' Outside the development environment a failure is passed on to the caller.
            If InDevEnv() Then Stop Else Throw
        End Try
    End Sub
    ''' <summary>
    ''' Checks only the success flags of two full passes, not result values. The second pass runs
    ''' after every file has been loaded once.
    ''' </summary>
    Public Sub xxTestBaseSampleFilesNow()
        ' attempt to load all base sample files in the Samples dir
        Try
            ' test the program with all base sample files
            Dim status = TestEachFile()
            If Not status Then
                If InDevEnv() Then Stop Else Throw New ForecasterException("Fail: " & BaseSampleFileName & " unsuccessful CalculateForecast in first pass.")
            End If
            ' Reload the program again to insure no left over errors.
            status = TestEachFile()
            If Not status Then
                If InDevEnv() Then Stop Else Throw New ForecasterException("Fail: " & BaseSampleFileName & " unsuccessful CalculateForecast in second pass.")
            End If
        Catch ex As Exception
            If InDevEnv() Then Stop Else Throw
        End Try
    End Sub
    ''' <summary>
    ''' Returns the status of the last forecast and stops at the first failure. An empty file list
    ''' leaves status False.
    ''' </summary>
    Private Function TestEachFile()
        Dim status As Boolean
        Dim aList As New ArrayList
        Dim SourceFolder As String = "C:\Users\DevUser\Dropbox\Projects\Garsaria\Garsaria\Forecaster\Samples\"
        Dim sourceInventoryFile As String = "C:\Users\DevUser\Dropbox\Projects\Garsaria\GarsariaFileNames.txt"
        Dim FileNames() As String = FileLoad.GetFileNames(sourceInventoryFile)
        For I = 0 To FileNames.Length - 1
            BaseSampleFileName = FileNames(I).ToString
            Dim filePath As String = SourceFolder & BaseSampleFileName
            BaseSampleFileData = FileLoad.LoadFile(filePath)
            If Left(BaseSampleFileData, 4) = "PD94" Then
                ' Need to decode this file.
                BaseSampleFileData = Security.DecodeString(BaseSampleFileData)
            ElseIf Left(BaseSampleFileData, 5) = "<?xml" Then
                ' it is an XML file - assume it has already been decoded.
                ' block only allowed for readability-no action needed.
            Else
                ' We do not know what kind of file this is.
                If InDevEnv() Then
                    Stop
                Else
                    Throw New ForecasterException("File is unrecognized text: " & SourceFolder & BaseSampleFileName)
                End If
            End If
            Console.WriteLine("Test: " & BaseSampleFileName)
            FormMDI.BuildPlanObjectsFromXml(BaseSampleFileData, BaseSampleFileName, True)
            aList.Clear()
            aList = ConvertAssetTaxParametersToParamChanges()
            ' Only logged here, and the test continues.
            If aList.Count > 0 Then
                ' This case is not longer used and will not Load without problems.
                Console.WriteLine("This plan file has been updated to a new internal data format." & vbCrLf & _
                                  "Test: " & BaseSampleFileName)
            End If
            status = FormMDI.CalculateForecast(True)
            If Not status Then
                Exit For ' fail
            End If
        Next
        Return status
    End Function
    ''' <summary>
    ''' During the sample test a mismatch is written to the console and execution continues.
    ''' Otherwise it stops only in the development environment.
    ''' </summary>
    Public Sub ShouldBeEqualDecimals(A As Decimal, B As Decimal)
        If A <> B Then
            ' intentionally failed test
            If DoTestBaseSampleFiles Then
                Console.WriteLine("FAIL: ShouldBeEqualDecimals Test: " & BaseSampleFileName)
            Else
                If InDevEnv() Then Stop
            End If

        End If
    End Sub
End Module
