''' <summary>
''' The rules the Security summaries rest on, one case a branch.
''' </summary>
Public Class RuleTests
    ''' <summary>
    ''' xUnit builds a new RuleTests for each test, so each test gets its own Form1. The form is
    ''' never shown, and its rule methods are called on it directly.
    ''' </summary>
    Private ReadOnly Viewer As New Form1()

    <Fact>
    Public Sub LogonType_NamesKnownTypesOnly()
        Assert.Equal("RemoteInteractive", Viewer.LogonType("10"))
        ' Type 6 has no name in the table, so the result is the placeholder "-".
        Assert.Equal("-", Viewer.LogonType("6"))
    End Sub

    <Fact>
    Public Sub AccessMask_NamesSingleRights()
        Assert.Equal("WriteAttributes", Viewer.AccessMask("0x100"))
        ' Decimal 65536 is 0x10000, a single right, so a decimal value is named just as a hex one
        ' is.
        Assert.Equal("Delete", Viewer.AccessMask("65536"))
        ' 0x3 holds two rights (1 + 2), so no single name fits and the input comes back as given.
        Assert.Equal("3", Viewer.AccessMask("0x3"))
    End Sub

    <Fact>
    Public Sub SID_NamesEachSidInBraces()
        ' Each %{SID} becomes a line of its own. The well-known S-1-5-32-548 is named, while the
        ' domain SID stays in braces. Input with no SID in it gives Nothing.
        Assert.Equal("Account Operators" & vbCrLf & "{S-1-5-21-1-2-3-4}" & vbCrLf, Viewer.SID("%{S-1-5-32-548} %{S-1-5-21-1-2-3-4}"))
        Assert.Null(Viewer.SID("no group"))
    End Sub

    <Fact>
    Public Sub SubStatus_ExplainsBothSpellings()
        Assert.Equal("User logon with misspelled or bad password", Viewer.SubStatus("0xC000006A"))
        Assert.Equal("User logon with misspelled or bad password", Viewer.SubStatus("0xc000006a"))
        ' An unknown status code comes back unchanged.
        Assert.Equal("0xC0000999", Viewer.SubStatus("0xC0000999"))
    End Sub

    <Fact>
    Public Sub Category_FindsTheSubcategoryGuid()
        Assert.Equal("Logon/Logoff > Logon", Viewer.Category("{0cce9215-69ae-11d9-bed3-505054503030}"))
        ' A %% code comes back as given, but text that is neither a known GUID nor a %% code gives
        ' "UNKNOWN".
        Assert.Equal("%%8274", Viewer.Category("%%8274"))
        Assert.Equal("UNKNOWN", Viewer.Category("unknown"))
    End Sub

    <Fact>
    Public Sub AuditPolicyChanges_SummarisesTheCodes()
        Assert.Equal("Success Removed", Viewer.AuditPolicyChanges("%%8448"))
        Assert.Equal("Success Added", Viewer.AuditPolicyChanges("%%8449"))
        Assert.Equal("Failure Removed", Viewer.AuditPolicyChanges("%%8450"))
        Assert.Equal("Failure Added", Viewer.AuditPolicyChanges("%%8451"))
        ' A comma-separated list names each code in turn and joins the names with ", ".
        Assert.Equal("Success Removed, Failure Removed", Viewer.AuditPolicyChanges("%%8448, %%8450"))
        Assert.Equal("Success Added, Failure Added", Viewer.AuditPolicyChanges("%%8449, %%8451"))
        Assert.Equal("Success Added, Failure Removed", Viewer.AuditPolicyChanges("%%8449, %%8450"))
        Assert.Equal("-", Viewer.AuditPolicyChanges("-"))
    End Sub

    <Fact>
    Public Sub ReturnShortString_CutsLongTextInTheMiddle()
        Dim LongPath As String = "C:\" & New String("a"c, 40) & New String("b"c, 37)
        Assert.Equal("", Form1.ReturnShortString(Nothing, 50))
        Assert.Equal("C:\short.evtx", Form1.ReturnShortString("C:\short.evtx", 50))
        ' The path is 80 characters long. With a limit of 50 it keeps the first 22 (C:\ and 19
        ' a's) and the last 22 b's around " ... ", 49 characters in all.
        Assert.Equal("C:\" & New String("a"c, 19) & " ... " & New String("b"c, 22), Form1.ReturnShortString(LongPath, 50))
    End Sub

    <Fact>
    Public Sub RetrieveValueFromXML_EventData_ReadsANameGivenOnce()
        Using Logs As New LogFolder()
            Logs.WriteLog("Security.evtx", LogFolder.EventXml(4688, 0, 1, "Security", "Microsoft-Windows-Security-Auditing", "DC01",
                "NewProcessName=C:\Windows\System32\cmd.exe", "Twice=1", "Twice=2"))

            Using Form As Form1 = Logs.ShowForm()
                LogFolder.Pick(Form, "Security.evtx")
                ' The log holds one event, so row 0 is its record.
                Dim Record As Object = Form.GridView_Viewer.GetRow(0)

                Assert.Equal("C:\Windows\System32\cmd.exe", Form.RetrieveValueFromXML_EventData(Record, "NewProcessName"))
                Assert.Equal("", Form.RetrieveValueFromXML_EventData(Record, "Absent"))
                ' A data name that appears twice gives an empty string, the same as a name that is
                ' absent.
                Assert.Equal("", Form.RetrieveValueFromXML_EventData(Record, "Twice"))
            End Using
        End Using
    End Sub
End Class
