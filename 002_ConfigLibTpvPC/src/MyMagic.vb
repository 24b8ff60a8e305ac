Imports System.Text
Imports System.Security.Cryptography

''' <remarks>NO MODIFICAR ESTE CÓDIGO</remarks>
Friend Module MyMagic
    ''' <summary>
    ''' Returns a string which combined with the secret word in B64, allows us
    ''' to decrypt the secret word itself.
    ''' </summary>
    ''' <remarks>NON CHANGE THIS</remarks>
    Function GiveIt2Me() As String
        ' GiveIt2Me builds the key text and pads it with '$' to 24 characters. PadRight never
        ' truncates, so longer text would stay longer. 24 ASCII characters give 24 UTF-8 bytes, a
        ' valid TripleDES key size.
        Dim textoNormal As New StringBuilder

        textoNormal.Append("CLAVE_SECRETA")

        Return textoNormal.ToString.PadRight(24, "$"c)
    End Function

#Region "MisClaves y encriptación de clave interna de BD"

    ''' <summary>
    ''' The Static locals are initialised on the first call only. Later calls decrypt again only
    ''' when the argument differs from the previous one; otherwise the cached plain value is
    ''' returned.
    ''' </summary>
    Function GetWhitePass(strfPassB64 As String) As String

        Static azul As String = strfPassB64
        Static s As String = GiveIt2Me()
        Static blanca As String = Decrypt3DES_ECB(azul, s)

        If azul <> strfPassB64 Then
            azul = strfPassB64
            blanca = Decrypt3DES_ECB(azul, s)
        End If

        Return blanca

    End Function

    ''' <param name="strfPass">Contraseña en texto plano</param>
    ''' <remarks>NON CHANGE THIS</remarks>
    Function GetBlackPass(strfPass As String) As String
        ' This mirrors GetWhitePass: the encrypted result is cached and recomputed only when the
        ' plain input changes from the previous call.
        Static s As String = GiveIt2Me()
        Static azul As String = Encrypt3DES_ECB(strfPass, s)
        Static blanca As String = strfPass

        If blanca <> strfPass Then
            blanca = strfPass
            azul = Encrypt3DES_ECB(blanca, s)
        End If

        Return azul
    End Function
#End Region

    Function Decrypt3DES_ECB(strfDataB64 As String, strfKey24 As String) As String
        Try
            Dim modulo As Integer = 0
            ' Missing Base64 padding is restored to a multiple of 4. For example, length 22 gives
            ' modulo 2, so two '=' are added to reach 24. Modulo 1 adds three '=', which
            ' FromBase64String rejects, sending control to the Catch.
            modulo = strfDataB64.Length Mod 4
            Dim datosB64 As String = strfDataB64
            If modulo > 0 Then
                datosB64 = datosB64.PadRight(datosB64.Length + (4 - modulo), "="c)
            End If

            Dim dataToDecrypt() As Byte = Convert.FromBase64String(datosB64)
            Dim keyBytes() As Byte = System.Text.Encoding.UTF8.GetBytes(strfKey24)

            ' All the magic here
            Dim alg As New TripleDESCryptoServiceProvider
            With alg
                .Key = keyBytes
                .Mode = CipherMode.ECB
                .Padding = PaddingMode.PKCS7
            End With

            ' Using disposes the provider even though the method returns from inside the block.
            Using provider As TripleDESCryptoServiceProvider = alg

                Dim ict As ICryptoTransform = provider.CreateDecryptor()
                Dim resultArray() As Byte = ict.TransformFinalBlock(dataToDecrypt, 0, dataToDecrypt.Length)

                provider.Clear()

                Return System.Text.Encoding.UTF8.GetString(resultArray)

            End Using

        Catch ex As Exception
            'Claramente no estaba encriptado, devolvemos el mismo dato
        End Try

        ' Invalid Base64, a rejected key or bad padding all end here with the input unchanged.
        ' Callers therefore cannot tell a failed decryption from a value that was never encrypted.
        Return strfDataB64
    End Function
    ''' <summary>
    ''' Encrypt3DES_ECB is the inverse of Decrypt3DES_ECB, using the same key, mode and PKCS7
    ''' padding. Its output is standard padded Base64, which that method accepts directly.
    ''' </summary>
    Function Encrypt3DES_ECB(strfData As String, strfKey24 As String) As String
        Try
            Dim dataToEncrypt() As Byte = System.Text.Encoding.UTF8.GetBytes(strfData)
            Dim keyBytes() As Byte = System.Text.Encoding.UTF8.GetBytes(strfKey24)

            Dim alg As New TripleDESCryptoServiceProvider
            With alg
                .Key = keyBytes
                .Mode = CipherMode.ECB
                .Padding = PaddingMode.PKCS7
            End With

            Using provider As TripleDESCryptoServiceProvider = alg
                Dim ict As ICryptoTransform = provider.CreateEncryptor()
                Dim resultArray() As Byte = ict.TransformFinalBlock(dataToEncrypt, 0, dataToEncrypt.Length)
                provider.Clear()

                Return Convert.ToBase64String(resultArray, 0, resultArray.Length)
            End Using
        Catch ex As Exception
            'Claramente no estaba encriptado, devolvemos el mismo dato
        End Try

        ' If encryption throws, for example because the key length is rejected, the plain input is
        ' returned as it is.
        Return strfData
    End Function

End Module
