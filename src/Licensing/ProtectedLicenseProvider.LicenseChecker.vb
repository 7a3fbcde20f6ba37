Imports System.ComponentModel
Imports System.IO
Imports System.Runtime.CompilerServices
Imports System.Security.Cryptography

Namespace Licensing
    Partial Friend Class ProtectedLicenseProvider
        Inherits LicenseProvider

        Partial Friend Class LicenseChecker

            ''' <summary>
            ''' Shared cache of key material, filled on the first call to Validate; once it is
            ''' non-Nothing, the resource is never read or decrypted again.
            ''' </summary>
            Friend Shared Data As LicenseData

            ''' <summary>
            ''' NoInlining stops the JIT from inlining this method, so it always runs as its own
            ''' frame.
            ''' </summary>
            <MethodImpl(MethodImplOptions.NoInlining)>
            Friend Shared Function Validate(ByVal e() As Byte) As Boolean
                Try
                    Try
                        If Data Is Nothing Then
                            ' Opens an embedded manifest resource from the assembly that defines
                            ' the type resolved from a metadata handle; the resource name comes
                            ' from the string table.
                            Dim reader As New BinaryReader(System.Type.GetTypeFromHandle(Metadata.MetadataResolver.GetTypeHandle(33554472)).Assembly.GetManifestResourceStream(Resources2.StringTable.DecodeString(19374)))
                            reader.BaseStream.Position = 0
                            Dim encrypted() As Byte = reader.ReadBytes(CInt(reader.BaseStream.Length))
                            ' Key and IV placeholders
                            Dim key() As Byte = New Byte(31) {}
                            Dim iv() As Byte = New Byte(15) {}
                            ' The string table supplies the cipher; only its mode is set here, to
                            ' CBC, so the key and IV sizes must suit that algorithm.
                            Dim algorithm As SymmetricAlgorithm = Resources2.StringTable.CreateAlgorithm()
                            algorithm.Mode = CipherMode.CBC
                            Dim decryptor As ICryptoTransform = algorithm.CreateDecryptor(key, iv)
                            Dim output As New MemoryStream()
                            Dim cryptoStream As New CryptoStream(output, decryptor, CryptoStreamMode.Write)
                            cryptoStream.Write(encrypted, 0, encrypted.Length)
                            ' FlushFinalBlock pushes the last block and strips the padding;
                            ' without it the tail of the decrypted data would be missing from
                            ' output.
                            cryptoStream.FlushFinalBlock()
                            Dim decrypted As Byte() = output.ToArray()
                            output.Close()
                            cryptoStream.Close()
                            reader.Close()

                            Data = New LicenseData(1024)
                            Dim position As Integer = 0
                            ' Fields are read from the decrypted buffer in a fixed order, modulus
                            ' then exponent, so that order must match how the resource was
                            ' written.
                            Data.Modulus = New BigNumber(ReadNumberBytes(position, decrypted))
                            Data.Exponent = New BigNumber(ReadNumberBytes(position, decrypted))
                            ' The private parts are read only when more than one byte is left
                            ' after the public modulus and exponent.
                            If position < decrypted.Length - 1 Then
                                Data.PrimeP = New BigNumber(ReadNumberBytes(position, decrypted))
                                Data.PrimeQ = New BigNumber(ReadNumberBytes(position, decrypted))
                                Data.ExponentP = New BigNumber(ReadNumberBytes(position, decrypted))
                                Data.ExponentQ = New BigNumber(ReadNumberBytes(position, decrypted))
                                Data.Coefficient = New BigNumber(ReadNumberBytes(position, decrypted))
                                Data.PrivateExponent = New BigNumber(ReadNumberBytes(position, decrypted))
                            End If
                        End If
                    Catch

                    End Try
                    ' Validation still runs if loading the key data failed above, because that
                    ' Catch is empty; a Nothing license, however, is rejected at once.
                    If e Is Nothing Then Return False
                    Dim stream As New MemoryStream(e)
                    Dim licenseReader As New BinaryReader(stream)
                    stream.Position = 0
                    ' License layout is a 4-byte Int32 signature length, then the signature, then
                    ' the content. For example, a 100-byte license with length 64 leaves 100 - 4 -
                    ' 64 = 32 content bytes.
                    Dim signature As Byte() = licenseReader.ReadBytes(licenseReader.ReadInt32())
                    Dim content As Byte() = licenseReader.ReadBytes(CInt(stream.Length - 4 - signature.Length))
                    licenseReader.Close()

                    If (VerifyRsaSignature(Data, content, signature)) Then Return True
                    Return False
                Catch
                    Return False
                End Try
            End Function
        End Class
    End Class
End Namespace
