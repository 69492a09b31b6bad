Module FileStuff

    ' Given a full path to a file, return the Last Node of the path (which is usually the FileName + extension),
    ' or the Last Node without its extension if NoExtension is True
    Function FileTitle(ByVal file_name As String, Optional ByVal NoExtension As Boolean = False) As String
        ' Comparing a String to Nothing is also true for "", so both inputs return "".
        If file_name = Nothing Then Return ""
        ' A backslash and a forward slash both count as separators.
        Dim pos As Integer = file_name.LastIndexOfAny({"\"c, "/"c})

        If pos >= 0 Then
            Dim title = file_name.Substring(pos + 1)

            If Not NoExtension Then
                Return title
            Else
                ' Only the last dot is cut, so report.tar.gz gives report.tar.
                pos = title.LastIndexOf(".")
                If pos >= 0 Then
                    Return title.Substring(0, pos)
                Else
                    Return title
                End If
            End If
        Else
            ' With no separator the whole input is the title.
            pos = file_name.LastIndexOf(".")
            If NoExtension AndAlso pos >= 0 Then Return file_name.Substring(0, pos)
            Return file_name
        End If
    End Function

    ' Given a full file_name = "C:\DOS\COMMAND.COM" path to a file, return everything up to 
    ' the last "\" or "/" (including it).
    Function FilePath(ByVal file_name As String) As String
        If file_name = Nothing Then Return ""
        Dim pos As Integer = file_name.LastIndexOfAny({"\"c, "/"c})
        If pos >= 0 Then
            Return file_name.Substring(0, pos + 1)
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Removes one pair of double quotes only when the first and last characters are both quotes;
    ''' any other input is returned unchanged.
    ''' </summary>
    Function FileNameUnquoted(ByVal file_name As String) As String
        Dim pos As Integer = file_name.LastIndexOf(Chr(34))
        If pos < 1 OrElse pos <> file_name.Length - 1 Then Return file_name
        Dim retstring As String = file_name.Substring(0, pos)
        If file_name.Substring(0, 1) <> Chr(34) Then Return file_name
        retstring = retstring.Substring(1, retstring.Length - 1)
        Return retstring
    End Function
End Module

''' <summary>
''' Reads the sample-file inventory (one file name per line) and whole sample files for
''' TestBaseSampleFiles.
''' </summary>
Module FileLoad

    Function GetFileNames(ByVal InventoryFile As String) As String()
        Return System.IO.File.ReadAllLines(InventoryFile).Where(Function(Line) Line.Trim.Length > 0).ToArray
    End Function

    Function LoadFile(ByVal TheFileName As String) As String
        Return System.IO.File.ReadAllText(TheFileName)
    End Function
End Module
