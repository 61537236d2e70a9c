' Replacement of the maker's framework (lbDataAccessHelper), written from the library's callers.
Imports System.IO

Namespace lbDataAccessHelper.lbnDB

    ''' <summary>Turns stored file bodies (byte arrays) back into files, images and icons.</summary>
    Public NotInheritable Class CFile

        Public Shared Sub ByteArrayToFile(ByVal oBytes As Byte(), ByVal sFile As String)
            File.WriteAllBytes(sFile, If(oBytes, New Byte() {}))
        End Sub

        Public Shared Function ByteArrayToImage(ByVal oBytes As Byte()) As Image
            If oBytes Is Nothing OrElse oBytes.Length = 0 Then Return Nothing
            ' The stream stays open for the image's life, as GDI+ needs.
            Return Image.FromStream(New MemoryStream(oBytes))
        End Function

        Public Shared Function ByteArrayToIcon(ByVal oBytes As Byte()) As Icon
            If oBytes Is Nothing OrElse oBytes.Length = 0 Then Return Nothing
            Return New Icon(New MemoryStream(oBytes))
        End Function

    End Class

End Namespace
