' Stand-in for the NorthernApex utility library: BigMessageBox (a message box), FormValidator
' (not-blank checks on form fields) and Security (SHA-256 hashing of a string).
Imports System.Security.Cryptography
Imports System.Text

Namespace NorthernApex.Windows.Forms

    Public NotInheritable Class BigMessageBox

        Public Shared Function Show(ByVal text As String) As DialogResult
            Return MessageBox.Show(text)
        End Function

        Public Shared Function Show(ByVal text As String, ByVal caption As String, ByVal buttons As MessageBoxButtons, ByVal icon As MessageBoxIcon) As DialogResult
            Return MessageBox.Show(text, caption, buttons, icon)
        End Function

        Public Shared Function Show(ByVal text As String, ByVal caption As String, ByVal buttons As MessageBoxButtons, ByVal icon As MessageBoxIcon, ByVal defaultButton As MessageBoxDefaultButton, ByVal options As MessageBoxOptions) As DialogResult
            Return MessageBox.Show(text, caption, buttons, icon, defaultButton, options)
        End Function

    End Class

    ''' <summary>Keeps the controls that must not be left blank.</summary>
    Public Class FormValidator

        Private ReadOnly mNotBlank As New List(Of Control)

        Public Event MovingFocusToControl(ByVal Ctrl As Control)

        ''' <summary>Registers ctrl as one that must not be blank and puts value in it.</summary>
        Public Sub AddNotBlank(ByVal ctrl As Control, ByVal value As String)
            If Not mNotBlank.Contains(ctrl) Then mNotBlank.Add(ctrl)
            ctrl.Text = value
        End Sub

        Public Sub RemoveControl(ByVal ctrl As Control)
            mNotBlank.Remove(ctrl)
        End Sub

        ''' <summary>False for a registered control left blank, which then gets the focus.</summary>
        Public Function IsControlValid(ByVal ctrl As Control) As Boolean
            If mNotBlank.Contains(ctrl) AndAlso String.IsNullOrWhiteSpace(ctrl.Text) Then
                RaiseEvent MovingFocusToControl(ctrl)
                ctrl.Focus()
                Return False
            End If
            Return True
        End Function

    End Class

End Namespace

Namespace NorthernApex.Utility

    Public NotInheritable Class Security

        ''' <summary>The SHA-256 hash of the text's UTF-8 bytes, as 64 uppercase hex digits.</summary>
        Public Shared Function EncryptStringSHA256(ByVal text As String) As String
            Using sha As SHA256 = SHA256.Create()
                Dim hash As Byte() = sha.ComputeHash(Encoding.UTF8.GetBytes(If(text, "")))
                Return String.Concat(hash.Select(Function(b) b.ToString("X2")))
            End Using
        End Function

    End Class

End Namespace
