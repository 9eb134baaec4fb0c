Imports VRPCore

Public Class XRGraphPlotData
    Inherits BaseVRPIconData

    ''' <summary>
    ''' Set only by SetUserRootDir and read by both GetNewTempImgPath and ClearOldTempImgPaths, so
    ''' SetUserRootDir must run before the first genFuncCallScript or both paths are built from
    ''' Nothing.
    ''' </summary>
    Private m_userTempDir As String  ' temp dir for img files

    Public Sub New()
        _vars = New IconVars()

        Me.init()

        Me.setDefaultValues()
    End Sub

    Public Sub SetUserRootDir(ByVal userRoot As String)
        m_userTempDir = IO.Path.Combine(userRoot, "temp").Replace("\", "/")
    End Sub

    Public Overrides Sub init()
        _vars.i.clear()
        _vars.i.addVar("input")
        ' The step always has exactly one input named "input" and one output named "result", and
        ' neither list can be changed by the user.
        _vars.i.changable = False

        _vars.o.clear()
        _vars.o.addVar("result")
        _vars.o.changable = False
    End Sub

    Public Overrides Sub setDefaultValues()
    End Sub

    Public Sub print(Optional ByVal title As String = "")
    End Sub

    ''' <summary>
    ''' Cleanup runs only on the first genFuncCallScript call of this instance; the flag is cleared
    ''' even when nothing was deleted.
    ''' </summary>
    Private m_execFirstTime As Boolean = True
    Public Overrides Function genFuncCallScript() As String
        If m_execFirstTime Then

            ClearOldTempImgPaths()

            m_execFirstTime = False
        End If

        Dim script As String = _
        _T & "# function call" + vbCrLf

        ' Deploy new tempImgPath to .GlobalEnv
        Dim tempImgPath = GetNewTempImgPath()
        ' The new PDF path is sent to R before the plotting call, so each generated script draws
        ' into a new file.
        script += String.Format("{0}vrp.RGP.SetTempPdfPath(""{1}"")", _T, tempImgPath) + vbCrLf

        ' call the function and set the result to output
        script += String.Format( _
        "{0}{1} = vrp.{2}(", _T, Me.vars.RObjName, _vrpFuncName) + vbCrLf

        Dim i As Int32

        ' input array
        If Me.vars.i.count > 0 Then
            ' With _bInputAsList, all input names go into one list(...) argument; otherwise they
            ' are separate arguments. For inputs a and b this gives "list(a, b)," or "a, b,".
            If _bInputAsList Then
                script += String.Format( _
                "{0}{0}list({1})", _
                _T, String.Join(", ", Me.vars.i.names)) + "," + vbCrLf
            Else
                script += String.Format( _
                "{0}{0}{1}", _
                _T, String.Join(", ", Me.vars.i.names)) + "," + vbCrLf
            End If
        End If

        ' vrp params
        Dim n As Int32 = _vrpParams.Count
        If n > 0 Then
            For i = 0 To n - 1
                script += String.Format( _
                    "{0}{0}{1}", _T, _vrpParams(i))
                ' Every parameter except the last gets a trailing comma; with n=3, params 0 and 1
                ' get "," and param 2 does not.
                If i <> n - 1 Then
                    script += ","
                End If
                script += vbCrLf
            Next
        End If

        script += _T + ")" + vbCrLf

        Return script
    End Function


    Private Function GetNewTempImgPath() As String
        Dim pn As String = "[XRGraphPlotData.GetNewTempImgPath]"
        ' Using the tick count gives names that differ for calls made at different ticks, and
        ' every name matches the "VRP.RGraph.*.pdf" pattern that ClearOldTempImgPaths deletes.
        Dim tempImgPath = _
        System.IO.Path.Combine(
            m_userTempDir,
            String.Format("VRP.RGraph.{0}.pdf",
                         DateTime.Now.Ticks.ToString)) _
        .Replace("\", "/")

        VRPLog.file.debugLn(String.Format("{0} tempImgPath={1}", pn, tempImgPath))
        Return tempImgPath

    End Function

    Private Sub ClearOldTempImgPaths()
        Dim pn As String = "[XRGraphPlotData.ClearOldTempImgPaths]"
        ' A missing temp directory means there is nothing to clear.
        If IO.Directory.Exists(m_userTempDir) = False Then Return

        ' Any error while listing files is swallowed, so script generation goes on.
        Try
            Dim msg As String
            VRPLog.file.debugLn(String.Format("{0} Check remaining img files in {1}", pn, m_userTempDir))
            ' Only top-level files matching the graph pattern are touched, so other files in the
            ' temp directory stay.
            For Each f As String In IO.Directory.GetFiles(m_userTempDir, "VRP.RGraph.*.pdf", IO.SearchOption.TopDirectoryOnly)
                If IO.File.Exists(f) Then
                    msg = String.Format("deleting ({0}) ... ", IO.Path.GetFileName(f))
                    ' Delete errors are ignored here, and the result is judged by checking the
                    ' file again, so a locked file is only logged.
                    Try
                        IO.File.Delete(f)
                    Catch ex As Exception

                    End Try

                    If IO.File.Exists(f) Then
                        msg += "Failed. (maybe file is locked. OK to ignore)"
                    Else
                        msg += "OK"
                    End If
                    VRPLog.file.debugLn(msg)

                End If
            Next
        Catch ex As Exception

        End Try

    End Sub
End Class
