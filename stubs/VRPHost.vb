' Stand-in for the VRP host program's object for one icon (vmsObj): it keeps what the icon hands
' to the host, for the host to show.
Namespace VRPHost

    Public Class VmsObj
        Public isCalledByBatch As Boolean
        Public iCount, oCount As Integer
        Public iNames, oNames As String()
        Public iChangable, oChangable As Boolean
        Public iconImageName, helpContext, helpPath As String

        Public Sub setIOInfo_v2(ByVal iCount As Integer, ByVal iNames As String(), ByVal iChangable As Boolean,
                                ByVal oCount As Integer, ByVal oNames As String(), ByVal oChangable As Boolean,
                                ByVal iconImageName As String, ByVal helpContext As String, ByVal helpPath As String)
            Me.iCount = iCount : Me.iNames = iNames : Me.iChangable = iChangable
            Me.oCount = oCount : Me.oNames = oNames : Me.oChangable = oChangable
            Me.iconImageName = iconImageName : Me.helpContext = helpContext : Me.helpPath = helpPath
        End Sub
    End Class

End Namespace
