' The program's debug log, which PreUninstall.vb writes to at each step (written for this build:
' the first commit calls it but holds no declaration). Each line goes to the console.

Module LCDebug

    ''' <summary>Writes one line; with arguments, format is a String.Format pattern.</summary>
    Sub Print(format As String, ParamArray args() As Object)
        If args Is Nothing OrElse args.Length = 0 Then
            Console.WriteLine(format)
        Else
            Console.WriteLine(String.Format(format, args))
        End If
    End Sub

End Module
