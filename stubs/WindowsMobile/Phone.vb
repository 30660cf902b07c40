' Stand-in for the phone that the code was written for (a device, not rebuilt here): the state of
' the stand-in phone is kept as plain text files in the folder named by PHONE_DIR (the current
' directory when it is unset).
Friend Module Phone

    Public Function File(ByVal name As String) As String
        Return IO.Path.Combine(If(Environment.GetEnvironmentVariable("PHONE_DIR"), ""), name)
    End Function

    ''' <summary>
    ''' The trimmed text of a state file, or Nothing when the file is absent.
    ''' </summary>
    Public Function ReadState(ByVal name As String) As String
        If Not IO.File.Exists(File(name)) Then
            Return Nothing
        End If
        Return IO.File.ReadAllText(File(name)).Trim()
    End Function

End Module
