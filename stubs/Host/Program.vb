' Stand-in for the AutoCAD program (AutoCAD is not on this machine): it does AutoCAD's part for a
' plug-in and no more. Given the plug-in's assembly and optionally a drawing file, it opens the
' drawing (or a new one), creates the plug-in's IExtensionApplication class and calls Initialize,
' then reads lines from standard input as AutoCAD's command line does: a line naming a
' <CommandMethod> runs it (on the instance of its class for the active drawing), and while a
' command or a form prompts, the next line answers the prompt. QUIT or the end of input ends it.
Imports System.Collections.Concurrent
Imports System.Reflection
Imports System.Threading
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Runtime
Imports AutoCADStandIn
Imports CoreApp = Autodesk.AutoCAD.ApplicationServices.Core.Application

Module Program

    Private ReadOnly Commands As New Dictionary(Of String, MethodInfo)(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly Instances As New Dictionary(Of Tuple(Of Type, Document), Object)

    <STAThread>
    Function Main(args As String()) As Integer
        If args.Length < 1 Then
            Console.Error.WriteLine("usage: Host.exe <plug-in.dll> [drawing.dwg]")
            Return 2
        End If
        ' AutoCAD's program is not a .NET one, so a plug-in finds no entry assembly (My.Application
        ' then describes the plug-in itself). The plug-in runs in a domain of its own to keep that.
        Dim domain = AppDomain.CreateDomain("AutoCAD", Nothing, AppDomain.CurrentDomain.SetupInformation)
        domain.SetData("args", args)
        domain.DoCallBack(AddressOf RunInDomain)
        Return CInt(domain.GetData("exitCode"))
    End Function

    Private Sub RunInDomain()
        AppDomain.CurrentDomain.SetData("exitCode", Run(DirectCast(AppDomain.CurrentDomain.GetData("args"), String())))
    End Sub

    Private Function Run(args As String()) As Integer
        Windows.Forms.Application.EnableVisualStyles()
        Dim plugin = Assembly.LoadFrom(IO.Path.GetFullPath(args(0)))
        Dim docs = CoreApp.DocumentManager
        If args.Length > 1 Then docs.Open(IO.Path.GetFullPath(args(1)), False) Else docs.Add(Nothing)
        ' Like AutoCAD, the program works in its own folder, where the plug-in's files are installed.
        Environment.CurrentDirectory = AppDomain.CurrentDomain.BaseDirectory

        For Each t In plugin.GetTypes()
            For Each m In t.GetMethods(BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.Static)
                For Each attr In m.GetCustomAttributes(Of CommandMethodAttribute)()
                    Commands(attr.GlobalName) = m
                Next
            Next
        Next

        Dim applications As New List(Of IExtensionApplication)
        For Each t In plugin.GetTypes().Where(Function(x) GetType(IExtensionApplication).IsAssignableFrom(x) AndAlso Not x.IsAbstract)
            Dim app = DirectCast(Activator.CreateInstance(t), IExtensionApplication)
            applications.Add(app)
            app.Initialize()
        Next

        Dim lines As New BlockingCollection(Of String)
        Dim reader As New Thread(Sub()
                                     Do
                                         Dim line = Console.In.ReadLine()
                                         If line Is Nothing Then Exit Do
                                         lines.Add(line)
                                     Loop
                                     lines.CompleteAdding()
                                 End Sub) With {.IsBackground = True}
        reader.Start()
        CommandLine.Attach(lines)

        Do
            Dim line = CommandLine.ReadLine("Command:")
            If line Is Nothing OrElse line.Trim().Equals("QUIT", StringComparison.OrdinalIgnoreCase) Then Exit Do
            If line.Trim() <> "" Then RunCommand(line.Trim())
        Loop

        For Each app In applications
            app.Terminate()
        Next
        Return 0
    End Function

    Private Sub RunCommand(name As String)
        Dim method As MethodInfo = Nothing
        If Not Commands.TryGetValue(name, method) Then
            Console.WriteLine("Unknown command """ & name.ToUpperInvariant() & """.")
            Return
        End If
        Dim target As Object = Nothing
        If Not method.IsStatic Then
            Dim key = Tuple.Create(method.DeclaringType, CoreApp.DocumentManager.MdiActiveDocument)
            If Not Instances.TryGetValue(key, target) Then
                target = Activator.CreateInstance(method.DeclaringType)
                Instances(key) = target
            End If
        End If
        Try
            method.Invoke(target, Nothing)
        Catch ex As TargetInvocationException
            Console.WriteLine(vbLf & "Unhandled exception in " & name.ToUpperInvariant() & ": " & ex.InnerException.ToString())
        End Try
    End Sub

End Module
