Imports System.Threading
Imports System.Windows.Forms
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Answers every message box that opens while it is alive with one answer and records each
''' box's caption, so a test whose path reaches MsgBox can never hang.
''' </summary>
Public NotInheritable Class Boxes
    Implements IDisposable

    Public ReadOnly Captions As New List(Of String)
    Private ReadOnly Answer As DialogResult
    Private Running As Boolean = True
    Private ReadOnly Watcher As Thread

    Public Sub New(Optional ByVal Answer As DialogResult = DialogResult.OK)
        Me.Answer = Answer
        Watcher = New Thread(AddressOf Watch)
        Watcher.IsBackground = True
        Watcher.Start()
    End Sub

    Private Sub Watch()
        Dim Seen As New HashSet(Of Form)
        While Running
            Try
                For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray()
                    If f.Visible AndAlso f.IsHandleCreated AndAlso Seen.Add(f) Then
                        f.BeginInvoke(Sub()
                                          SyncLock Captions
                                              Captions.Add(f.Text)
                                          End SyncLock
                                          f.DialogResult = Answer
                                      End Sub)
                    End If
                Next
            Catch ex As InvalidOperationException
                ' The form list changed while it was copied; look again.
            End Try
            Thread.Sleep(20)
        End While
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Running = False
        Watcher.Join()
    End Sub
End Class
