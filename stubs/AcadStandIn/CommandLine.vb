' Stand-in for AutoCAD: its command line. Loads the add-in, runs the commands typed at "Command:",
' and at QUIT or end of input lists every live entity of the active drawing.
Imports System.Reflection
Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime

Namespace Global.AcadStandIn

    Public Module CommandLine

        <STAThread>
        Public Function Main(args As String()) As Integer
            If args.Length = 0 Then
                Console.Error.WriteLine("usage: mono AcadStandIn.exe <add-in.dll> [drawing ...]")
                Return 2
            End If
            For Each dwg In args.Skip(1)
                Try
                    Application.DocumentManager.Add(dwg)
                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    Console.WriteLine("Cannot open " & dwg & ": " & ex.Message)
                End Try
            Next
            Dim commands = LoadCommands(Assembly.LoadFrom(args(0)))
            Do
                Console.Write(vbLf & "Command: ")
                Dim line = Console.In.ReadLine()
                If line Is Nothing OrElse line.Trim().ToUpperInvariant() = "QUIT" Then Exit Do
                If line.Trim() = "" Then Continue Do
                Dim method As MethodInfo = Nothing
                If Not commands.TryGetValue(line.Trim(), method) Then
                    Console.WriteLine("Unknown command """ & line.Trim().ToUpperInvariant() & """.")
                    Continue Do
                End If
                Try
                    method.Invoke(If(method.IsStatic, Nothing, Activator.CreateInstance(method.DeclaringType)), Nothing)
                Catch ex As TargetInvocationException
                    Console.WriteLine("; error: " & ex.InnerException.Message)
                End Try
            Loop
            Console.WriteLine()
            Console.Write(ListDrawing(Application.DocumentManager.MdiActiveDocument.Database))
            Return 0
        End Function

        ''' <summary>Every method carrying a CommandMethod, by its name, case ignored.</summary>
        Friend Function LoadCommands(addIn As Assembly) As Dictionary(Of String, MethodInfo)
            Dim commands As New Dictionary(Of String, MethodInfo)(StringComparer.OrdinalIgnoreCase)
            For Each t In addIn.GetTypes()
                For Each m In t.GetMethods(BindingFlags.Public Or BindingFlags.Static Or BindingFlags.Instance)
                    Try
                        For Each a As CommandMethodAttribute In m.GetCustomAttributes(GetType(CommandMethodAttribute), False)
                            commands(a.GlobalName) = m
                        Next
                    Catch ex As IO.FileNotFoundException
                        ' A member over a library this machine lacks (WPF under Mono) is no command.
                    End Try
                Next
            Next
            Return commands
        End Function

        ''' <summary>One line per live entity: handle, type, layer, geometry and text, xdata application names.</summary>
        Friend Function ListDrawing(db As Database) As String
            Dim sb As New Text.StringBuilder()
            For Each e In db.LiveEntities()
                Dim apps = String.Join(",", e.XDataApps())
                sb.AppendLine(Hex(e.Handle) & " " & e.GetType().Name & " " & e.Layer & " " & e.Describe() & If(apps = "", "", " xdata=" & apps))
            Next
            Return sb.ToString()
        End Function

    End Module

End Namespace
