' Replacement of the maker's framework assembly lbDataAccessHelper (shell helper), written from the library's callers.

Namespace lbDataAccessHelper.lbnUtilities

    Public NotInheritable Class CShellAPI
        Private Sub New()
        End Sub

        ''' <summary>
        ''' Opens a file or URL with the program the system associates with it: ShellExecute on Windows, xdg-open
        ''' elsewhere (Mono's shell execute does not reach it for a URL). Returns False when nothing could open it.
        ''' </summary>
        Public Shared Function OpenFile(ByVal sPathOrUrl As String) As Boolean
            If String.IsNullOrEmpty(sPathOrUrl) Then Return False
            Try
                If Environment.OSVersion.Platform = PlatformID.Unix Then
                    System.Diagnostics.Process.Start(New System.Diagnostics.ProcessStartInfo("xdg-open", """" & sPathOrUrl & """") With {.UseShellExecute = False})
                Else
                    System.Diagnostics.Process.Start(New System.Diagnostics.ProcessStartInfo(sPathOrUrl) With {.UseShellExecute = True})
                End If
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function
    End Class
End Namespace
