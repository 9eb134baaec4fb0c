' Replacement for VRPCore, the VRP host program's own library: the base classes of an icon and its
' data, the icon's variables and the log, written from what XRGraphPlot calls.
Namespace VRPCore

    Public MustInherit Class BaseVRPIcon
        Protected _vmsObj As Object  ' the host's object for this icon, called late bound
        Protected _data As BaseVRPIconData
        Protected _ru As New RServCommon.RUtil()

        Public Overridable Sub initSet(ByVal vmsObj As Object)
            _vmsObj = vmsObj
        End Sub

        Public Overridable Function loadObject(ByRef vmsObj As Object) As Boolean
            _vmsObj = vmsObj
            Return True
        End Function

        ''' <summary>The user's own VRP folder.</summary>
        Protected Function getSystemUserRootDir() As String
            Return IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "VRP")
        End Function

        Protected MustOverride Function getIconImageName() As String
        Protected MustOverride Function getHelpContext() As String

        Protected Overridable Function getHelpPath() As String
            Return "VRP.chm"
        End Function

        Public ReadOnly Property data As BaseVRPIconData
            Get
                Return _data
            End Get
        End Property
    End Class

    Public MustInherit Class BaseVRPIconData
        Protected _vars As IconVars
        Protected _T As String = vbTab
        ' XRGraphPlotData calls vrp.XRGraphPlot
        Protected _vrpFuncName As String = Text.RegularExpressions.Regex.Replace(Me.GetType().Name, "Data$", "")
        Protected _vrpParams As New List(Of String)
        Protected _bInputAsList As Boolean

        Public ReadOnly Property vars As IconVars
            Get
                Return _vars
            End Get
        End Property

        Public MustOverride Sub init()
        Public MustOverride Sub setDefaultValues()
        Public MustOverride Function genFuncCallScript() As String
    End Class

    Public Class IconVars
        Public ReadOnly i As New IconVarList(), o As New IconVarList()
        Public RObjName As String  ' the R object that takes the call's value, named by the host
    End Class

    Public Class IconVarList
        Private ReadOnly m_names As New List(Of String)
        Public changable As Boolean

        Public ReadOnly Property count As Integer
            Get
                Return m_names.Count
            End Get
        End Property

        Public ReadOnly Property names As String()
            Get
                Return m_names.ToArray()
            End Get
        End Property

        Public Sub clear()
            m_names.Clear()
        End Sub

        Public Sub addVar(ByVal name As String)
            m_names.Add(name)
        End Sub
    End Class

    Public Class VRPLog
        Public Shared ReadOnly file As New VRPLog()
        Private ReadOnly m_path As String = IO.Path.Combine(IO.Path.GetTempPath(), "VRP.log")

        Public Sub debugLn(ByVal msg As String)
            writeLn("DEBUG", msg)
        End Sub

        Public Sub errLn(ByVal msg As String)
            writeLn("ERROR", msg)
        End Sub

        Private Sub writeLn(ByVal level As String, ByVal msg As String)
            SyncLock Me
                IO.File.AppendAllText(m_path, level & " " & msg & Environment.NewLine)
            End SyncLock
        End Sub
    End Class

End Namespace
