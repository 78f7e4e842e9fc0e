Namespace Global.Holders

    ''' <summary>
    ''' frmInitialize's designer reads its layout values from a binary blob by offset. The blob is
    ''' not part of the project, so every read throws.
    ''' </summary>
    Friend NotInheritable Class BlobReader

        Friend Shared Function ReadInt32(ByVal offset As Integer) As Integer
            Throw New NotSupportedException("frmInitialize's layout data is not part of the project.")
        End Function

        Friend Shared Function ReadSingle(ByVal offset As Integer) As Single
            Throw New NotSupportedException("frmInitialize's layout data is not part of the project.")
        End Function

    End Class

    ''' <summary>
    ''' The string half of frmInitialize's layout data, read by offset. It is not part of the
    ''' project either, so every read throws.
    ''' </summary>
    Friend NotInheritable Class StringBlob

        Friend Shared Function ReadString(ByVal offset As Integer) As String
            Throw New NotSupportedException("frmInitialize's layout data is not part of the project.")
        End Function

    End Class

End Namespace
