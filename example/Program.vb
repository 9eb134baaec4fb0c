' Plays the VRP host program: loads the XRGraphPlot icon, calls it as the host does and prints
' what the icon hands back.
Imports System.IO
Imports RServCommon
Imports VRPHost
Imports VRPProcIconXRGraphPlot

Module Program
    Sub Main(ByVal args As String())
        Dim host As New VmsObj With {.isCalledByBatch = args.Contains("--batch")}
        Dim icon As New XRGraphPlot()
        icon.initSet(host)
        Console.WriteLine("inputs: {0} {{{1}}} changeable={2}", host.iCount, String.Join(", ", host.iNames), host.iChangable)
        Console.WriteLine("outputs: {0} {{{1}}} changeable={2}", host.oCount, String.Join(", ", host.oNames), host.oChangable)
        Console.WriteLine("icon image: {0}, help context: {1}, help path: {2}", host.iconImageName, host.helpContext, host.helpPath)

        Console.WriteLine("loadObject: {0}", icon.loadObject(host))
        For Each cmd In RUtil.commands
            Console.WriteLine("R got: " & cmd)
        Next

        ' The user's VRP/temp folder, where R draws each graph into a VRP.RGraph.*.pdf file
        Dim temp = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "VRP", "temp")
        Directory.CreateDirectory(temp)
        File.WriteAllText(Path.Combine(temp, "VRP.RGraph.0.pdf"), "")  ' a graph left by an earlier session
        Dim countPdfs = Function() Directory.GetFiles(temp, "VRP.RGraph.*.pdf").Length
        Console.WriteLine("old PDFs in {0}: {1}", temp, countPdfs())

        icon.data.vars.RObjName = "graph1"
        Console.Write(icon.data.genFuncCallScript())
        Console.WriteLine("old PDFs left after the first call: {0}", countPdfs())
        Console.Write(icon.data.genFuncCallScript())
    End Sub
End Module
