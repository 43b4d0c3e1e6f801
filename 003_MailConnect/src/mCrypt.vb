''' <summary>
''' Reversible encryption of the secrets in a .mcs file (the DocuWare password and the SQL
''' connection strings), shared by the add-in and the administration so that each reads what the
''' other writes. The same text always gives the same result, and "" stays "".
''' </summary>
Module mCrypt

    Private Function Cipher() As System.Security.Cryptography.SymmetricAlgorithm
        Dim c As System.Security.Cryptography.SymmetricAlgorithm = System.Security.Cryptography.Aes.Create()
        c.Key = System.Security.Cryptography.SHA256.Create().ComputeHash(System.Text.Encoding.UTF8.GetBytes("MailConnect"))
        c.IV = New Byte(15) {}
        Return c
    End Function

    Friend Function QuickEncrypt(ByVal sText As String) As String
        If sText = "" Then Return ""
        Dim b As Byte() = System.Text.Encoding.UTF8.GetBytes(sText)
        Using c As System.Security.Cryptography.SymmetricAlgorithm = Cipher()
            Return Convert.ToBase64String(c.CreateEncryptor().TransformFinalBlock(b, 0, b.Length))
        End Using
    End Function

    Friend Function QuickDecrypt(ByVal sText As String) As String
        If sText = "" Then Return ""
        Dim b As Byte() = Convert.FromBase64String(sText)
        Using c As System.Security.Cryptography.SymmetricAlgorithm = Cipher()
            Return System.Text.Encoding.UTF8.GetString(c.CreateDecryptor().TransformFinalBlock(b, 0, b.Length))
        End Using
    End Function
End Module
