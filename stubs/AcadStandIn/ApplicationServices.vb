' Stand-in for AutoCAD: Autodesk.AutoCAD.ApplicationServices, the host's documents.
Imports System.Collections
Imports System.IO
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput

Namespace Global.Autodesk.AutoCAD.ApplicationServices.Core

    Public NotInheritable Class Application
        Public Shared ReadOnly Property DocumentManager As New DocumentCollection()

        ''' <summary>Answers for the active document, as its COM document does.</summary>
        Public Shared Function GetSystemVariable(name As String) As Object
            Return DocumentManager.MdiActiveDocument.GetAcadDocument().GetVariable(name)
        End Function
    End Class

End Namespace

Namespace Global.Autodesk.AutoCAD.ApplicationServices

    Public NotInheritable Class Application
        Public Shared Function ShowModalDialog(formToShow As Form) As DialogResult
            ' No owner window is passed, so the dialog is not parented to the host window the way
            ' AutoCAD's ShowModalDialog parents it.
            Return formToShow.ShowDialog()
        End Function
    End Class

    Public Class DocumentCollection
        Implements IEnumerable
        Private ReadOnly _documents As New List(Of Document)
        Private _active As Document
        Private _untitled As Integer

        ''' <summary>With no drawing open, a new untitled one is started.</summary>
        Public ReadOnly Property MdiActiveDocument As Document
            Get
                ' Starting a new drawing here differs from AutoCAD, where MdiActiveDocument is
                ' null while no document is open.
                If _documents.Count = 0 Then Add()
                Return _active
            End Get
        End Property

        ''' <summary>Opens the drawing file named, or a new untitled drawing, and makes it active.</summary>
        Friend Function Add(Optional fileName As String = Nothing) As Document
            Dim db As New Database(True, False)
            Dim name As String
            Dim readOnlyFile As Boolean = False
            If fileName Is Nothing Then
                _untitled += 1
                name = "Drawing" & _untitled & ".dwg"
            Else
                db.ReadDwgFile(fileName, FileOpenMode.OpenForReadAndAllShare, True, "")
                name = db.FileName
                readOnlyFile = (File.GetAttributes(fileName) And FileAttributes.ReadOnly) <> 0
            End If
            Dim doc As New Document(Me, db, name, readOnlyFile)
            _documents.Add(doc)
            _active = doc
            Return doc
        End Function

        Friend Sub Remove(doc As Document)
            _documents.Remove(doc)
            If _active Is doc Then _active = _documents.LastOrDefault()
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _documents.ToList().GetEnumerator()
        End Function
    End Class

    Public Class Document
        Private ReadOnly _manager As DocumentCollection
        Friend Locks As Integer
        Public ReadOnly Property Database As Database
        Public ReadOnly Property Editor As Editor
        Public ReadOnly Property Name As String
        Public ReadOnly Property IsReadOnly As Boolean

        Friend Sub New(manager As DocumentCollection, db As Database, name As String, isReadOnly As Boolean)
            _manager = manager
            Database = db
            Me.Name = name
            Me.IsReadOnly = isReadOnly
            Editor = New Editor(db)
        End Sub

        Public ReadOnly Property TransactionManager As DatabaseServices.TransactionManager
            Get
                Return Database.TransactionManager
            End Get
        End Property

        Public Function LockDocument() As DocumentLock
            Return New DocumentLock(Me)
        End Function

        ''' <summary>True while the document holds a lock.</summary>
        Public Function LockMode(includeMyLocks As Boolean) As Boolean
            ' The argument is ignored and a Boolean comes back, whereas AutoCAD's LockMode returns
            ' a DocumentLockMode.
            Return Locks > 0
        End Function

        Public Sub CloseAndSave(fileName As String)
            Database.SaveAs(fileName)
            _manager.Remove(Me)
        End Sub

        Public Sub CloseAndDiscard()
            _manager.Remove(Me)
        End Sub

        Public Function GetAcadDocument() As Interop.AcadDocument
            Return New Interop.AcadDocument(Database)
        End Function
    End Class

    Public Class DocumentLock
        Implements IDisposable
        Private _doc As Document

        Friend Sub New(doc As Document)
            _doc = doc
            doc.Locks += 1
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            If _doc IsNot Nothing Then _doc.Locks -= 1
            _doc = Nothing
        End Sub
    End Class

End Namespace
