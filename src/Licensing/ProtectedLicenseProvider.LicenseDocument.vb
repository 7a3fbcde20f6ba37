Imports System.IO
Imports System.Numerics
Imports System.Security.Cryptography

Namespace Licensing
    Partial Friend Class ProtectedLicenseProvider

        Partial Friend Class LicenseChecker

            Friend MatchPart1 As Boolean
            Friend MatchPart2 As Boolean
            Friend MatchPart3 As Boolean
            Friend MatchPart4 As Boolean
            Friend MatchPart5 As Boolean
            Friend MatchPart6 As Boolean
            Friend LicenseKey As String
            Friend AllowableMatches As Integer
            Friend ExpirationDate As Date
            Friend ExpirationDays As Integer
            Friend ExpirationRuns As Integer
            Friend RequireAllExpired As Boolean
            Friend IsFullVersion As Boolean
            Friend CloseOnExpiry As Boolean
            Friend ShowDateMessage As Boolean
            Friend DateMessage As String
            Friend ShowDaysMessage As Boolean
            Friend DaysMessage As String
            Friend ShowRunsMessage As Boolean
            Friend RunsMessage As String

            ''' <summary>
            ''' Reads one number at e: a 4-byte little-endian length, then that many bytes. e moves
            ''' past it.
            ''' </summary>
            Friend Shared Function ReadNumberBytes(ByRef e As Integer, ByVal p As Byte()) As Byte()
                Dim q As Integer = BitConverter.ToInt32(p, e)
                Dim r As Byte() = New Byte(q - 1) {}
                Array.Copy(p, e + 4, r, 0, q)
                e += 4 + q
                Return r
            End Function

            ''' <summary>
            ''' The settings in the signed part of a licence Validate accepted: what follows the
            ''' signature, in the order of the fields above.
            ''' </summary>
            Friend Shared Function FromLicense(ByVal e() As Byte) As LicenseChecker
                Dim p As New BinaryReader(New MemoryStream(e))
                p.BaseStream.Position = 4 + p.ReadInt32()
                Dim q As New LicenseChecker
                q.MatchPart1 = p.ReadBoolean()
                q.MatchPart2 = p.ReadBoolean()
                q.MatchPart3 = p.ReadBoolean()
                q.MatchPart4 = p.ReadBoolean()
                q.MatchPart5 = p.ReadBoolean()
                q.MatchPart6 = p.ReadBoolean()
                q.LicenseKey = p.ReadString()
                q.AllowableMatches = p.ReadInt32()
                q.ExpirationDate = Date.FromBinary(p.ReadInt64())
                q.ExpirationDays = p.ReadInt32()
                q.ExpirationRuns = p.ReadInt32()
                q.RequireAllExpired = p.ReadBoolean()
                q.IsFullVersion = p.ReadBoolean()
                q.CloseOnExpiry = p.ReadBoolean()
                q.ShowDateMessage = p.ReadBoolean()
                q.DateMessage = p.ReadString()
                q.ShowDaysMessage = p.ReadBoolean()
                q.DaysMessage = p.ReadString()
                q.ShowRunsMessage = p.ReadBoolean()
                q.RunsMessage = p.ReadString()
                p.Close()
                Return q
            End Function

        End Class

        ''' <summary>
        ''' The licence state kept in the registry and in files: trial dates and counts, and a
        ''' Revision so the newest copy wins.
        ''' </summary>
        Friend Class LicenseDocument

            Friend Revision As Integer
            Friend LastSeenDate As Date
            Friend LastCheckDate As Date
            Friend DaysUsed As Integer
            Friend RunsUsed As Integer

            ''' <summary>
            ''' Throws when e does not decrypt with p and q, or is not a state.
            ''' </summary>
            Friend Sub LoadEncrypted(ByVal e As String, ByVal p As Byte(), ByVal q As Byte())
                Dim r As Byte() = Convert.FromBase64String(e)
                Using s As SymmetricAlgorithm = Resources2.StringTable.CreateAlgorithm()
                    r = s.CreateDecryptor(p, q).TransformFinalBlock(r, 0, r.Length)
                End Using
                Dim t As New BinaryReader(New MemoryStream(r))
                Revision = t.ReadInt32()
                LastSeenDate = Date.FromBinary(t.ReadInt64())
                LastCheckDate = Date.FromBinary(t.ReadInt64())
                DaysUsed = t.ReadInt32()
                RunsUsed = t.ReadInt32()
                t.Close()
            End Sub

            Friend Function ToEncryptedString(ByVal e As Byte(), ByVal p As Byte()) As String
                Dim q As New MemoryStream
                Dim r As New BinaryWriter(q)
                r.Write(Revision)
                r.Write(LastSeenDate.ToBinary())
                r.Write(LastCheckDate.ToBinary())
                r.Write(DaysUsed)
                r.Write(RunsUsed)
                r.Flush()
                Dim s As Byte() = q.ToArray()
                Using t As SymmetricAlgorithm = Resources2.StringTable.CreateAlgorithm()
                    Return Convert.ToBase64String(t.CreateEncryptor(e, p).TransformFinalBlock(s, 0, s.Length))
                End Using
            End Function

        End Class

        ''' <summary>
        ''' Shared by the expiry checkers: how many were started and how many have expired.
        ''' </summary>
        Friend Class UsageCounter
            Friend RequiredCount As Integer
            Friend ExpiredCount As Integer
        End Class

        Partial Friend Class LicenseData

            Shared Sub New()
                ' The PKCS#1 DigestInfo prefix for MD5, with byte 13 (the OID's last byte, 5)
                ' zeroed, as VerifyPkcs1Signature compares it.
                DigestInfoPrefix = New Byte() {&H30, &H20, &H30, &HC, &H6, &H8, &H2A, &H86, &H48, &H86, &HF7, &HD, &H2, 0, &H5, 0, &H4, &H10}
            End Sub

            ''' <summary>
            ''' Checks a PKCS#1 v1.5 signature over the MD5 hash of e.
            ''' </summary>
            Friend Overloads Function VerifyHash(ByVal e As Byte(), ByVal p As Byte()) As Boolean
                Using q As MD5 = MD5.Create()
                    Return VerifyPkcs1Signature(q.ComputeHash(e), p)
                End Using
            End Function

            ''' <summary>
            ''' When element p is the one named q, its Base64 content is read into r.
            ''' </summary>
            Friend Shared Function ReadBigInteger(ByVal e As System.Xml.XmlTextReader, ByVal p As String, ByVal q As String, ByRef r As BigNumber) As Boolean
                If p <> q Then Return False
                r = New BigNumber(Convert.FromBase64String(e.ReadElementString()))
                Return True
            End Function

            ''' <summary>
            ''' Pads e with leading zeros to p bytes. A longer e is returned as it is.
            ''' </summary>
            Friend Shared Function PadToLength(ByVal e As Byte(), ByVal p As Integer) As Byte()
                If e.Length >= p Then Return e
                Dim q As Byte() = New Byte(p - 1) {}
                Array.Copy(e, 0, q, p - e.Length, e.Length)
                Return q
            End Function

            ''' <summary>
            ''' True when r bytes of e from p equal those of q from s; False when either runs short.
            ''' </summary>
            Friend Shared Function CompareBytes(ByVal e As Byte(), ByVal p As Integer, ByVal q As Byte(), ByVal s As Integer, ByVal r As Integer) As Boolean
                If e.Length - p < r OrElse q.Length - s < r Then Return False
                For t As Integer = 0 To r - 1
                    If e(p + t) <> q(s + t) Then Return False
                Next
                Return True
            End Function

        End Class

        ''' <summary>
        ''' A non-negative number for the RSA routines, read from and written to big-endian bytes
        ''' as RSAParameters holds them. System.Numerics.BigInteger does the arithmetic.
        ''' </summary>
        Friend Class BigNumber

            Private ReadOnly _value As BigInteger

            Friend Sub New(ByVal e As Byte())
                ' BigInteger reads little-endian two's complement: reverse, and end on a zero byte.
                Dim p As Byte() = New Byte(e.Length) {}
                For q As Integer = 0 To e.Length - 1
                    p(q) = e(e.Length - 1 - q)
                Next
                _value = New BigInteger(p)
            End Sub

            Private Sub New(ByVal e As BigInteger)
                _value = e
            End Sub

            Friend Function ModPow(ByVal e As BigNumber, ByVal p As BigNumber) As BigNumber
                Return New BigNumber(BigInteger.ModPow(_value, e._value, p._value))
            End Function

            Friend Function GetBytes() As Byte()
                Dim e As Byte() = _value.ToByteArray()
                Dim p As Integer = e.Length
                If p > 1 AndAlso e(p - 1) = 0 Then p -= 1
                Dim q As Byte() = New Byte(p - 1) {}
                For r As Integer = 0 To p - 1
                    q(r) = e(p - 1 - r)
                Next
                Return q
            End Function

            Public Shared Operator >=(ByVal e As BigNumber, ByVal p As BigNumber) As Boolean
                Return e._value >= p._value
            End Operator

            Public Shared Operator <=(ByVal e As BigNumber, ByVal p As BigNumber) As Boolean
                Return e._value <= p._value
            End Operator

        End Class

        Partial Private Class TimeExpiryChecker

            Friend Shared Instance As TimeExpiryChecker

            Public Sub New(e As LicenseChecker, p As LicenseDocument, q As Type)
                _options = e
                _state = p
                _licenseType = q
            End Sub

        End Class

    End Class
End Namespace
