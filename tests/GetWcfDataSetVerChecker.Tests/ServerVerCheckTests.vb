Imports ZipDbClass.DSClass

Public Class ServerVerCheckTests
    Implements IDisposable

    ''' <summary>
    ''' Each test instance gets its own uniquely named scratch root under the temp folder, so tests
    ''' never see each other's files.
    ''' </summary>
    Private ReadOnly sRoot As String = Path.Combine(Path.GetTempPath(), "vcs" & Guid.NewGuid().ToString("N"))

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The existence check is needed because a test may finish without creating the root, as
        ' the one fed unpacked bytes does.
        If Directory.Exists(sRoot) Then Directory.Delete(sRoot, True)
    End Sub

    Private Sub AddFile(ByVal sFolder As String, ByVal sName As String)
        Directory.CreateDirectory(sFolder)
        File.WriteAllText(Path.Combine(sFolder, sName), sName)
    End Sub

    Friend Shared Function VerTable() As DataTable
        Dim dTable As New DataTable
        For Each sColumn As String In {"mode", "oldfile", "newfile", "op", "other"}
            dTable.Columns.Add(sColumn, GetType(String))
        Next
        Return dTable
    End Function

    ''' <summary>
    ''' Each entry is "folder\file" and is split at the backslash into mode and oldfile; for example
    ''' "APP\a1.zip" gives mode APP and oldfile a1.zip, and the other columns stay empty.
    ''' </summary>
    Private Shared Function ClientTable(ByVal ParamArray sFiles() As String) As Byte()
        Dim dTable As DataTable = VerTable()
        For Each sFile As String In sFiles
            dTable.Rows.Add(sFile.Split("\"c)(0), sFile.Split("\"c)(1))
        Next
        Return ZipDataTable(dTable)
    End Function

    Private Shared Function Rows(ByVal bResult() As Byte) As String()
        ' Each row is flattened to "mode|oldfile|newfile|op", with empty fields joined as blanks,
        ' then sorted ordinally so the assertions don't depend on the row order the server
        ' returns.
        Return UnZipDataTable(bResult).Select().Select(Function(r) String.Join("|", r("mode"), r("oldfile"), r("newfile"), r("op"))).OrderBy(Function(s) s, StringComparer.Ordinal).ToArray()
    End Function

    <Fact>
    Public Sub VerCheckNamesNewAndDroppedFilesAndAnswersNWhenUpToDate()
        AddFile(Path.Combine(sRoot, "M1", "APP"), "a2.zip")
        AddFile(Path.Combine(sRoot, "M1", "APP"), "b.zip")
        AddFile(Path.Combine(sRoot, "M1", "DB"), "d.zip")
        Dim server As New AccWcfData("UPDATE_NEW") With {.sServerUpdatePath = sRoot}

        ' The client lists a1 and b while the server holds a2, b and d, so a1 is expected to be
        ' marked DEL, a2 and d offered as new files, and b left out because it matches.
        Assert.Equal({"APP|a1.zip||DEL", "APP||a2.zip|", "DB||d.zip|"}, Rows(server.VerCheck("SC", "0000", "M1", ClientTable("APP\a1.zip", "APP\b.zip"), Nothing)))
        ' When the client lists exactly the server's files, the reply is the bytes of "N" rather
        ' than a packed table.
        Assert.Equal("N", System.Text.Encoding.Default.GetString(server.VerCheck("SC", "0000", "M1", ClientTable("APP\a2.zip", "APP\b.zip", "DB\d.zip"), Nothing)))
    End Sub

    <Fact>
    Public Sub VerCheckFromDream2ComparesWithTheUpdateFolder()
        AddFile(Path.Combine(sRoot, "update", "APP"), "a2.zip")
        ' Only sUpdatePath is set, and the file sits under its "update" subfolder rather than
        ' under the M1 folder.
        Dim server As New AccWcfData("UPDATE_NEW") With {.sUpdatePath = sRoot}

        Assert.Equal({"APP|a1.zip||DEL", "APP||a2.zip|"}, Rows(server.VerCheckFromDream2("SC", "0000", "M1", ClientTable("APP\a1.zip"), Nothing)))
    End Sub

    <Fact>
    Public Sub BytesThatAreNoPackedTableGiveNothing()
        Dim server As New AccWcfData("UPDATE_NEW") With {.sServerUpdatePath = sRoot, .sUpdatePath = sRoot}

        Assert.Null(server.VerCheck("SC", "0000", "M1", {1, 2, 3}, Nothing))
        ' The "N" reply bytes are not a packed table either, so they must also give Nothing.
        Assert.Null(server.VerCheckFromDream2("SC", "0000", "M1", System.Text.Encoding.Default.GetBytes("N"), Nothing))
    End Sub
End Class
