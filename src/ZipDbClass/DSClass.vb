Imports System.IO
Imports System.IO.Compression

Namespace Global.ZipDbClass
    ''' <summary>
    ''' Packs a DataTable, with its schema, into GZip-compressed bytes and back: the form in which
    ''' the version tables travel between client and update server.
    ''' </summary>
    Public Class DSClass
        Public Shared Function ZipDataTable(ByVal dTable As DataTable) As Byte()
            Dim sTableName As String = dTable.TableName
            If sTableName = "" Then dTable.TableName = "VerTab"
            Try
                Using ms As New MemoryStream()
                    Using gz As New GZipStream(ms, CompressionMode.Compress)
                        dTable.WriteXml(gz, XmlWriteMode.WriteSchema)
                    End Using
                    Return ms.ToArray()
                End Using
            Finally
                dTable.TableName = sTableName
            End Try
        End Function

        Public Shared Function UnZipDataTable(ByVal bytes() As Byte) As DataTable
            Dim dTable As New DataTable()
            Using gz As New GZipStream(New MemoryStream(bytes), CompressionMode.Decompress)
                dTable.ReadXml(gz)
            End Using
            Return dTable
        End Function
    End Class
End Namespace
