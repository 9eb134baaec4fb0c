Imports VRPCore
Imports RServCommon

Public Class XRGraphPlot
    Inherits BaseVRPIcon

    Public Overrides Sub initSet(ByVal vmsObj As Object)
        MyBase.initSet(vmsObj)

        ' SetUserRootDir is called right after construction so the temp directory is known before
        ' any script is generated.
        _data = New XRGraphPlotData()

        Dim userRoot As String = getSystemUserRootDir()

        DirectCast(_data, XRGraphPlotData).SetUserRootDir(userRoot)
        _data.init()
        '' Deploy IO info to .GlobalEnv
        _vmsObj.setIOInfo_v2( _
            _data.vars.i.count, _data.vars.i.names, _data.vars.i.changable,
            _data.vars.o.count, _data.vars.o.names, _data.vars.o.changable,
            getIconImageName, getHelpContext, getHelpPath)
    End Sub
    Public Overrides Function loadObject(ByRef vmsObj As Object) As Boolean

        ' Deploy the backup object to user's form
        If MyBase.loadObject(vmsObj) = False Then Return False

        Dim bIsCalledByBatch As Boolean = False
        Try
            ' The mode flag is read from the late-bound host object; if that fails, the error is
            ' logged and loading fails.
            bIsCalledByBatch = _vmsObj.isCalledByBatch
        Catch ex As Exception
            VRPLog.file.errLn(ex.ToString)
            Return False
        End Try
        VRPLog.file.debugLn(String.Format("isCalledByBatch = {0}", bIsCalledByBatch.ToString))

        '' deploy bIsCalledByBatch to .GlobalEnv$vmsObj
        Dim RCmd As String = _
            String.Format("vrp.setExecMode({0})", IIf(bIsCalledByBatch, 1, 0))
        VRPLog.file.debugLn(RCmd)
        Dim r As RCallResult = _ru.execRCommand(RCmd)
        ' If R rejects the mode command, loading fails.
        If r.Succeeded = False Then Return False

        Return True
    End Function


    Protected Overrides Function getIconImageName() As String
        Return "VRP_RGraph.ico"
    End Function
    Protected Overrides Function getHelpContext() As String
        Return "9158"
    End Function

End Class
