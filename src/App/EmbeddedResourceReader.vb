' The program reads some of its constants from a table of hidden values. That table is not part of
' this source: these readers decode nothing and answer each type's default value (0, 0.0,
' String.Empty) for every offset.

Namespace App

    Friend NotInheritable Class EmbeddedResourceReader

        Public Shared Function ReadInt32(ByVal Offset As Integer) As Integer
            Return 0
        End Function

        Public Shared Function ReadSingle(ByVal Offset As Integer) As Single
            Return 0.0F
        End Function

    End Class

    Friend NotInheritable Class EmbeddedStringReader

        Public Shared Function ReadString(ByVal Offset As Integer) As String
            Return String.Empty
        End Function

    End Class

End Namespace
