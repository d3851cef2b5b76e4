Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices

' The stand-in's documents and Console are shared by every test, so the tests run one at a time.
<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>Drives the add-in as AutoCAD and a user would: typed lines, dialogs and message boxes.</summary>
Friend Module Host

    ''' <summary>A new untitled drawing, made the active one.</summary>
    Function NewDrawing() As Document
        Return Core.Application.DocumentManager.Add()
    End Function

    Function ActiveDb() As Database
        Return Core.Application.DocumentManager.MdiActiveDocument.Database
    End Function

    Function Entities() As List(Of Entity)
        Return ActiveDb().LiveEntities().ToList()
    End Function

    ''' <summary>The document locks the active drawing still holds.</summary>
    Function Locks() As Integer
        Return Core.Application.DocumentManager.MdiActiveDocument.Locks
    End Function

    Function Ctl(Of T As Control)(f As Form, name As String) As T
        Return DirectCast(f.Controls.Find(name, True)(0), T)
    End Function

    ''' <summary>
    ''' Runs action with input as the typed lines and returns what was written to the command line.
    ''' A timer closes each message box (adding its text to messages) and hands every other form
    ''' that shows to onForm once. An exception that onForm lets out, which a posted call would
    ''' lose, closes the forms and is thrown here.
    ''' </summary>
    Function Run(input As String, action As Action, Optional messages As List(Of String) = Nothing, Optional onForm As Action(Of Form) = Nothing) As String
        Dim oldIn = Console.In, oldOut = Console.Out
        Dim written As New StringWriter()
        Console.SetIn(New StringReader(input))
        Console.SetOut(written)
        Dim seen As New HashSet(Of Form)
        Dim failure As Exception = Nothing
        Dim handOn As Action(Of Form) =
            Sub(f)
                Try
                    onForm(f)
                Catch ex As Exception
                    failure = ex
                    For Each open In System.Windows.Forms.Application.OpenForms.Cast(Of Form)().ToList()
                        open.Close()
                    Next
                End Try
            End Sub
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick,
            Sub()
                For Each f In System.Windows.Forms.Application.OpenForms.Cast(Of Form)().ToList()
                    If f.GetType().Name.Contains("MessageBox") Then
                        messages?.Add(FormText(f))
                        f.Close()
                    ElseIf onForm IsNot Nothing AndAlso f.Visible AndAlso seen.Add(f) Then
                        ' Posted, so that this tick ends and the timer can close the message boxes it brings.
                        f.BeginInvoke(handOn, f)
                    End If
                Next
            End Sub
        timer.Start()
        Try
            action()
        Finally
            timer.Dispose()
            Console.SetIn(oldIn)
            Console.SetOut(oldOut)
        End Try
        If failure IsNot Nothing Then Throw New InvalidOperationException("A form's handler threw.", failure)
        Return written.ToString()
    End Function

    ''' <summary>The strings a message box form holds: its caption and its message.</summary>
    Private Function FormText(f As Form) As String
        Dim t = f.GetType()
        Dim texts As New List(Of String) From {f.Text}
        For Each fi In t.GetFields(BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public)
            If fi.FieldType Is GetType(String) Then texts.Add(CStr(fi.GetValue(f)))
        Next
        Return String.Join("|", texts)
    End Function

End Module
