' Reads an ini path and default database profile from a shared helper and prints the derived
' connection details for inspection. Each step runs only if the previous value is non-empty, so a
' missing ini path stops after the first line. Any exception shows a message box with its stack
' trace, and the finally block always waits for a line of input before exiting.
Imports Miridor.Common

Module Module1
    Dim av As New Common.Helper
    Sub Main()
        Try
            Dim sIniFilePath As String = av.IniFilePath()
            Dim sProfileName As String = String.Empty
            Dim sConnectionString As String = String.Empty
            Dim sServer As String = String.Empty
            Dim sDatabase As String = String.Empty
            Dim sDBParm As String = String.Empty
            Dim sLock As String = String.Empty
            Dim sQuery As String = String.Empty

            ' Clearing or resizing can throw on some consoles, so those errors are swallowed here
            ' and the report still prints.
            Try
                Console.Clear()
                Console.SetWindowSize(160, 24)
            Catch
            End Try

            Console.WriteLine(String.Format("Avo.ini path      : ""{0}""", sIniFilePath))
            If String.IsNullOrEmpty(sIniFilePath) = False Then
                sProfileName = av.GetDefaultDbProfileName(True)
                Console.WriteLine(String.Format("Profile Name      : ""{0}""", sProfileName))
                Console.WriteLine()

                ' An empty profile name skips both lookups that depend on it.
                If String.IsNullOrEmpty(sProfileName) = False Then
                    sConnectionString = av.GetConnectionStringFromDbProfile(sProfileName)
                    Console.WriteLine(String.Format("ConnnectionString : ""{0}""", sConnectionString))
                    Console.WriteLine()

                    ' sLock and sQuery are passed along but never printed.
                    av.GetSqlcaFromDbProfile(sProfileName, sServer, sDatabase, sDBParm, sLock, sQuery)
                    Console.WriteLine("Powerbuilder      :")
                    Console.WriteLine(String.Format("Server Name       : ""{0}""", sServer))
                    Console.WriteLine(String.Format("Database Name     : ""{0}""", sDatabase))
                    Console.WriteLine(String.Format("DBParm            : ""{0}""", sDBParm))
                End If
            End If

        Catch ex As Exception
            ' Console output is not used here, so errors stay visible even if the window closes.
            MsgBox(ex.Message & vbCrLf & ex.StackTrace)
        Finally
            Console.WriteLine()
            Console.WriteLine("Press any key to continue ...")
            Console.ReadLine()
        End Try
    End Sub

End Module
