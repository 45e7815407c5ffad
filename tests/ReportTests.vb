Imports System.IO
Imports Xunit

Public Class ReportTests
    ''' <summary>
    ''' This is the same path Helper checks, so the tests share one real file that each test
    ''' rewrites or deletes.
    ''' </summary>
    Private ReadOnly sIniFilePath As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Avo.ini")

    Private Function RunMain() As String
        Dim oOut As New StringWriter()
        ' Supplies one empty input line and captures everything Main writes.
        Console.SetIn(New StringReader(vbLf))
        Console.SetOut(oOut)
        Module1.Main()
        Return oOut.ToString()
    End Function

    <Fact>
    Public Sub PrintsReport()
        File.WriteAllLines(sIniFilePath, {"[Database]", "DefaultProfile=P", "[Profile P]", "ConnectionString=cs", "Server=srv", "Database=db", "DBParm=parm"})
        Dim sOut As String = RunMain()
        ' Each value, the ini path first, must appear quoted after a colon.
        For Each sValue As String In {sIniFilePath, "P", "cs", "srv", "db", "parm"}
            Assert.Contains(": """ & sValue & """", sOut)
        Next
    End Sub

    <Fact>
    Public Sub NoIniPrintsEmptyPath()
        File.Delete(sIniFilePath)
        Dim sOut As String = RunMain()
        ' With no ini file, the empty path is printed as "" and no "Profile Name" text follows.
        Assert.Contains(": """"", sOut)
        Assert.DoesNotContain("Profile Name", sOut)
    End Sub

    <Fact>
    Public Sub HelperRules()
        Dim av As New Miridor.Common.Helper
        ' DefaultProfile under [Other] does not count. Section and key match regardless of case
        ' and surrounding spaces.
        File.WriteAllLines(sIniFilePath, {"[Other]", "DefaultProfile=x", "[PROFILE main]", " connectionstring = cs "})
        Assert.Contains(sIniFilePath, Assert.Throws(Of Exception)(Function() av.GetDefaultDbProfileName(True)).Message)
        Assert.Equal("", av.GetDefaultDbProfileName(False))
        Assert.Equal("cs", av.GetConnectionStringFromDbProfile("Main"))
    End Sub
End Class
