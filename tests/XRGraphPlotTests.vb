' Tests the XRGraphPlot icon against the stubbed host object, R link and log. initSet must hand
' fixed input, output, icon and help values to a VmsObj. loadObject must send vrp.setExecMode with
' 1 or 0, or, for a host object without isCalledByBatch, return False, send nothing and log an
' ERROR line. The script tests build icon data through NewIconData, which points the user root at
' a fresh temp folder so PDF files can be planted there and checked.
Imports System.IO
Imports System.Text.RegularExpressions
Imports RServCommon
Imports VRPHost
Imports VRPProcIconXRGraphPlot
Imports Xunit

' One class, so that the tests that read R's shared command list and the log run one at a time.
Public Class XRGraphPlotTests

    Private Shared Function NewTempDir() As String
        ' A random folder name under the system temp folder keeps each test's PDFs apart, and
        ' FullName gives the absolute path that the expected script text is built from.
        Return Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName
    End Function

    ''' <summary>
    ''' The script must carry a root of our choosing under temp, and graph1 as the R object name,
    ''' which the script pattern expects.
    ''' </summary>
    Private Shared Function NewIconData(ByVal userRoot As String) As XRGraphPlotData
        Dim icon As New XRGraphPlot()
        icon.initSet(New VmsObj())
        Dim data = DirectCast(icon.data, XRGraphPlotData)
        data.SetUserRootDir(userRoot)
        data.vars.RObjName = "graph1"
        Return data
    End Function

    <Fact>
    Public Sub InitSetHandsIOInfoToTheHost()
        Dim host As New VmsObj()
        Call New XRGraphPlot().initSet(host)
        Assert.Equal(1, host.iCount)
        Assert.Equal({"input"}, host.iNames)
        Assert.False(host.iChangable)
        Assert.Equal(1, host.oCount)
        Assert.Equal({"result"}, host.oNames)
        Assert.False(host.oChangable)
        Assert.Equal("VRP_RGraph.ico", host.iconImageName)
        Assert.Equal("9158", host.helpContext)
    End Sub

    <Fact>
    Public Sub LoadObjectTellsRTheExecMode()
        ' True must give vrp.setExecMode(1) and False vrp.setExecMode(0), each read as the newest
        ' entry of R's shared command list.
        For Each batch In {True, False}
            Dim host As Object = New VmsObj With {.isCalledByBatch = batch}
            Assert.True(New XRGraphPlot().loadObject(host))
            Assert.Equal(String.Format("vrp.setExecMode({0})", If(batch, 1, 0)), RUtil.commands.Last())
        Next
    End Sub

    <Fact>
    Public Sub LoadObjectFailsAndLogsWhenTheHostHasNoBatchFlag()
        Dim log = Path.Combine(Path.GetTempPath(), "VRP.log")
        ' Only the text this call appends to the shared log is checked, so earlier runs' lines
        ' don't matter.
        Dim logLength = If(File.Exists(log), File.ReadAllText(log).Length, 0)
        Dim commandCount = RUtil.commands.Count
        ' A plain Object has no isCalledByBatch member, so the late-bound read in loadObject
        ' fails.
        Dim host As New Object()
        Assert.False(New XRGraphPlot().loadObject(host))
        ' An unchanged count shows that nothing reached R.
        Assert.Equal(commandCount, RUtil.commands.Count)
        Assert.StartsWith("ERROR ", File.ReadAllText(log).Substring(logLength))
    End Sub

    <Fact>
    Public Sub GenFuncCallScriptSetsAFreshPdfPathBeforeTheCall()
        Dim root = NewTempDir()
        Dim script = NewIconData(root).genFuncCallScript()
        ' The script writes forward slashes, so the Windows path is converted before escaping, and
        ' \d+ allows any file number, e.g. root C:\T\ab gives C:/T/ab/temp/VRP.RGraph.7.pdf.
        Dim pdf = Regex.Escape(Path.Combine(root, "temp").Replace("\", "/")) & "/VRP\.RGraph\.\d+\.pdf"
        Assert.Matches("vrp\.RGP\.SetTempPdfPath\(""" & pdf & """\)\r\n\tgraph1 = vrp\.XRGraphPlot\(\r\n\t\tinput,\r\n", script)
    End Sub

    <Fact>
    Public Sub OnlyTheFirstCallClearsOldTopLevelPdfs()
        Dim root = NewTempDir()
        ' Creating temp\sub and taking its parent gives the temp folder and the subfolder at once.
        Dim temp = Directory.CreateDirectory(Path.Combine(root, "temp", "sub")).Parent.FullName
        ' One file should be removed, one has another name and one lies in a subfolder.
        For Each name In {"VRP.RGraph.1.pdf", "other.pdf", Path.Combine("sub", "VRP.RGraph.2.pdf")}
            File.WriteAllText(Path.Combine(temp, name), "")
        Next
        Dim data = NewIconData(root)
        Dim first = data.genFuncCallScript()
        ' Only top-level VRP.RGraph files go; other.pdf stays.
        Assert.Equal({"other.pdf"}, Directory.GetFiles(temp).Select(AddressOf Path.GetFileName))
        Assert.True(File.Exists(Path.Combine(temp, "sub", "VRP.RGraph.2.pdf")))

        ' A file made after the first call must survive the second call, and the second path must
        ' differ from the first.
        File.WriteAllText(Path.Combine(temp, "VRP.RGraph.3.pdf"), "")
        Dim pathOf = Function(s As String) Regex.Match(s, "SetTempPdfPath\(""(.*)""\)").Groups(1).Value
        Assert.NotEqual(pathOf(first), pathOf(data.genFuncCallScript()))
        Assert.True(File.Exists(Path.Combine(temp, "VRP.RGraph.3.pdf")))

        ' A root without a temp folder must still give the SetTempPdfPath line.
        Assert.Contains("SetTempPdfPath", NewIconData(Path.Combine(root, "none")).genFuncCallScript())
    End Sub

    ' Nothing in the project sets _bInputAsList or _vrpParams, so a subclass does.
    Private Class TwoInputData
        Inherits XRGraphPlotData

        ''' <summary>
        ''' Adds b after the single input, plus any params, and gives the data a fresh root of its
        ''' own.
        ''' </summary>
        Public Sub New(ByVal inputAsList As Boolean, ByVal ParamArray params As String())
            _bInputAsList = inputAsList
            _vars.i.addVar("b")
            _vrpParams.AddRange(params)
            SetUserRootDir(NewTempDir())
        End Sub
    End Class

    <Fact>
    Public Sub InputsGoInOneListOrApartAndEveryParamButTheLastGetsAComma()
        ' With one list, both inputs become list(input, b), still followed by a comma.
        Assert.Contains(vbTab & vbTab & "list(input, b)," & vbCrLf & vbTab & ")", New TwoInputData(True).genFuncCallScript())
        ' Inputs apart are joined on one line with a comma, and of x = 1 and y = 2 only y = 2, the
        ' last param, has none.
        Assert.EndsWith(vbTab & vbTab & "input, b," & vbCrLf & vbTab & vbTab & "x = 1," & vbCrLf &
                        vbTab & vbTab & "y = 2" & vbCrLf & vbTab & ")" & vbCrLf,
                        New TwoInputData(False, "x = 1", "y = 2").genFuncCallScript())
    End Sub

End Class
