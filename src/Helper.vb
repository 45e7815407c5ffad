Namespace Global.Miridor.Common
    ' Reads the database profiles in Avo.ini beside the program.
    Public Class Helper
        ''' <summary>
        ''' Builds the path of Avo.ini in the application's base directory and returns it only if
        ''' the file exists there; otherwise it returns String.Empty. ReadValue resolves it again on
        ''' every lookup.
        ''' </summary>
        Public Function IniFilePath() As String
            Dim sIniFilePath As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Avo.ini")
            Return If(IO.File.Exists(sIniFilePath), sIniFilePath, String.Empty)
        End Function

        ''' <summary>
        ''' Finds DefaultProfile under [Database]. If it is missing or empty, this returns
        ''' String.Empty, or throws when bRaiseError is set, with the ini path in the message.
        ''' </summary>
        Public Function GetDefaultDbProfileName(bRaiseError As Boolean) As String
            GetDefaultDbProfileName = ReadValue("Database", "DefaultProfile")
            If GetDefaultDbProfileName = String.Empty AndAlso bRaiseError Then Throw New Exception("No DefaultProfile in " & IniFilePath())
        End Function

        Public Function GetConnectionStringFromDbProfile(sProfileName As String) As String
            Return ReadValue("Profile " & sProfileName, "ConnectionString")
        End Function

        ''' <summary>
        ''' Each key is looked up separately, so the file is read five times. Absent keys come back
        ''' as String.Empty.
        ''' </summary>
        Public Sub GetSqlcaFromDbProfile(sProfileName As String, ByRef sServer As String, ByRef sDatabase As String,
            ByRef sDBParm As String, ByRef sLock As String, ByRef sQuery As String)
            Dim sSection As String = "Profile " & sProfileName
            sServer = ReadValue(sSection, "Server")
            sDatabase = ReadValue(sSection, "Database")
            sDBParm = ReadValue(sSection, "DBParm")
            sLock = ReadValue(sSection, "Lock")
            sQuery = ReadValue(sSection, "Query")
        End Sub

        ' Names match in any case; what is missing gives String.Empty.
        Private Function ReadValue(sSection As String, sKey As String) As String
            Dim sCurrent As String = String.Empty
            For Each sLine As String In IO.File.ReadAllLines(IniFilePath())
                ' InStr is 1-based, so for " connectionstring = cs " iEqual is 19. Left(sLine, 18)
                ' trims to "connectionstring" and Mid from 20 trims to "cs".
                Dim iEqual As Integer = InStr(sLine, "=")
                ' Headers are upper-cased, so "[PROFILE main]" matches section "Profile Main".
                ' Spaces inside the brackets are not trimmed.
                If Trim(sLine).StartsWith("[") Then sCurrent = UCase(Trim(sLine))
                If sCurrent = UCase("[" & sSection & "]") AndAlso iEqual > 0 AndAlso UCase(Trim(Left(sLine, iEqual - 1))) = UCase(sKey) Then
                    ' The first matching key in the section wins; later duplicates are never
                    ' reached.
                    Return Trim(Mid(sLine, iEqual + 1))
                End If
            Next
            Return String.Empty
        End Function
    End Class
End Namespace
