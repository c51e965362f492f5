Imports System.IO

Namespace Global.VerTools
    ''' <summary>
    ''' The version comparison on tables shaped like AccWcfData.createVerTab
    ''' (mode, oldfile, newfile, op, other); packages lie in &lt;path&gt;\&lt;mode&gt;\&lt;file&gt;.
    ''' </summary>
    Public Class VerTools
        Public Shared Sub GetLocalVerFile(ByVal dTable As DataTable, ByVal sPath As String)
            If Not Directory.Exists(sPath) Then Exit Sub
            For Each sModePath As String In Directory.GetDirectories(sPath)
                AddModeFiles(dTable, sModePath, Path.GetFileName(sModePath))
            Next
        End Sub

        Public Shared Sub GetLocalVerFile_Single(ByVal dTable As DataTable, ByVal sExeMode As String)
            Dim sModePath As String = Path.Combine(System.AppDomain.CurrentDomain.SetupInformation.ApplicationBase, "update", sExeMode)
            If Directory.Exists(sModePath) Then AddModeFiles(dTable, sModePath, sExeMode)
        End Sub

        Private Shared Sub AddModeFiles(ByVal dTable As DataTable, ByVal sModePath As String, ByVal sMode As String)
            For Each sFile As String In Directory.GetFiles(sModePath)
                Dim dRow As DataRow = dTable.NewRow()
                dRow("mode") = sMode
                dRow("oldfile") = Path.GetFileName(sFile)
                dTable.Rows.Add(dRow)
            Next
        End Sub

        ''' <summary>
        ''' Leaves in dTable only what the client must do: a row whose file the server still holds
        ''' goes, one whose file the server no longer holds gets op DEL, and each server file that no
        ''' row names is added with mode and newfile. sNo1 and sKey are not used.
        ''' </summary>
        Public Shared Sub CheckUpdate(ByVal dTable As DataTable, ByVal sPath As String, ByVal sNo1 As String, ByVal sKey As String)
            Dim dServer As DataTable = dTable.Clone()
            GetLocalVerFile(dServer, sPath)
            Dim lHeld As New HashSet(Of String)(dTable.Select().Select(Function(r) FileKey(r)), StringComparer.OrdinalIgnoreCase)
            Dim lServer As New HashSet(Of String)(dServer.Select().Select(Function(r) FileKey(r)), StringComparer.OrdinalIgnoreCase)
            For Each dRow As DataRow In dTable.Select()
                If lServer.Contains(FileKey(dRow)) Then
                    dTable.Rows.Remove(dRow)
                Else
                    dRow("op") = "DEL"
                End If
            Next
            For Each dRow As DataRow In dServer.Rows
                If Not lHeld.Contains(FileKey(dRow)) Then
                    Dim dNew As DataRow = dTable.NewRow()
                    dNew("mode") = dRow("mode")
                    dNew("newfile") = dRow("oldfile")
                    dTable.Rows.Add(dNew)
                End If
            Next
        End Sub

        Private Shared Function FileKey(ByVal dRow As DataRow) As String
            Return dRow("mode").ToString() & "\" & dRow("oldfile").ToString()
        End Function
    End Class
End Namespace
