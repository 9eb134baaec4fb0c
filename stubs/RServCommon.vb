' Stand-in for RServCommon, the VRP host program's link to R: R, its server and the host's vrp R
' functions are not here, so the link logs each command, keeps it and answers Succeeded.
Namespace RServCommon

    Public Class RCallResult
        Public Succeeded As Boolean
    End Class

    Public Class RUtil
        ''' <summary>Every command that R got, in order.</summary>
        Public Shared ReadOnly commands As New List(Of String)

        Public Function execRCommand(ByVal cmd As String) As RCallResult
            VRPCore.VRPLog.file.debugLn("R> " & cmd)
            SyncLock commands
                commands.Add(cmd)
            End SyncLock
            Return New RCallResult With {.Succeeded = True}
        End Function
    End Class

End Namespace
