Namespace filesize
    ''' <summary>
    ''' Turns a byte count into a size for a person to read.
    ''' </summary>
    Public Class filesize
        ''' <summary>
        ''' Divides by 1024 up to the largest unit that keeps the count at 1 or more, rounds it to
        ''' two decimals and adds the unit. For example, 1536 gives "1.5 KB" and 0 gives "0 bytes".
        ''' </summary>
        Public Function roundObjectSize(ByVal ObjectSize As Double) As String
            Dim Units() As String = {"bytes", "KB", "MB", "GB", "TB"}
            Dim i As Integer = 0
            While ObjectSize >= 1024 AndAlso i < Units.Length - 1
                ObjectSize = ObjectSize / 1024
                i += 1
            End While
            Return Math.Round(ObjectSize, 2) & " " & Units(i)
        End Function
    End Class
End Namespace
