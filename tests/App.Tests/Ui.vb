Imports System.Reflection
Imports RenroVo.Selsario.Dashboard

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Answers the modal dialogs the program opens while a test runs, in the order they open, and
''' keeps their texts. A dialog with no answer left is closed. It works through a Windows Forms
''' timer, which ticks inside the dialogs' own message loops on the test's thread.
''' </summary>
Friend Class Dialogs
    Implements IDisposable

    Public ReadOnly Texts As New List(Of String)
    Private ReadOnly mAnswers As Queue(Of Action(Of Form))
    Private ReadOnly mSeen As New HashSet(Of Form)
    Private WithEvents mTimer As New Timer() With {.Interval = 50}

    Public Sub New(ParamArray answers() As Action(Of Form))
        mAnswers = New Queue(Of Action(Of Form))(answers)
        mTimer.Start()
    End Sub

    Private Sub mTimer_Tick(sender As Object, e As EventArgs) Handles mTimer.Tick
        For Each frm As Form In Application.OpenForms.Cast(Of Form)().ToList()
            If frm.Modal AndAlso frm.Visible AndAlso mSeen.Add(frm) Then
                Texts.Add(TextOf(frm))
                ' Posted, so that a dialog the answer opens finds the timer free to tick.
                Dim answer As Action(Of Form) = If(mAnswers.Count > 0, mAnswers.Dequeue(), Sub(f) f.Close())
                frm.BeginInvoke(answer, frm)
                Return
            End If
        Next
    End Sub

    ''' <summary>A message box's message, or any other form's title.</summary>
    Public Shared Function TextOf(frm As Form) As String
        Dim field As FieldInfo = frm.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
        Return If(field Is Nothing, frm.Text, CStr(field.GetValue(frm)))
    End Function

    ''' <summary>Clicks the button with this text on a dialog.</summary>
    Public Shared Function Click(text As String) As Action(Of Form)
        Return Sub(frm) frm.Controls.OfType(Of Button)().First(Function(b) b.Text = text).PerformClick()
    End Function

    ''' <summary>Types a password into frmEnterPassword and clicks OK.</summary>
    Public Shared Function EnterPassword(password As String) As Action(Of Form)
        Return Sub(frm)
                   CType(frm, frmEnterPassword).txtPassword.Text = password
                   CType(frm, frmEnterPassword).btnOK.PerformClick()
               End Sub
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        mTimer.Dispose()
    End Sub
End Class

Friend Module Ui

    ''' <summary>
    ''' Shows frmMain as the program does. The licence check in its Load refuses and closes the
    ''' window; the test begins behind that check, so the window is kept open for it. The
    ''' messages shown while it loads are closed and their texts kept in messages.
    ''' </summary>
    Function ShowMain(Optional ByRef messages As List(Of String) = Nothing) As frmMain
        Dim frm As New frmMain()
        Dim keepOpen As FormClosingEventHandler = Sub(s, e) e.Cancel = True
        AddHandler frm.FormClosing, keepOpen
        Using dialogs As New Dialogs()
            frm.Show()
            messages = dialogs.Texts
        End Using
        RemoveHandler frm.FormClosing, keepOpen
        CloseLicenceBox()
        Return frm
    End Function

    Sub CloseLicenceBox()
        For Each box In Application.OpenForms.OfType(Of illAboutBox)().ToList()
            box.Close()
        Next
    End Sub

    ''' <summary>Settings that point at nothing: opening a connection fails at once.</summary>
    Sub UseNoDatabase()
        App.Configuration.RenroVoDataSource = "127.0.0.1,1"
        App.Configuration.RenroVoIntegratedSecurity = False
    End Sub

    ''' <summary>The settings as the settings file now holds them.</summary>
    Function SavedSettings() As AppConfig
        Dim saved As New AppConfig()
        saved.Initialize()
        Return saved
    End Function

End Module
