Imports CalvoRix.Client.Access

Namespace Client.Serializer

    Public Class BinarySecuritySerializer

#Region " Serialize "
        Public Sub Serialize(ByRef filestream As System.IO.FileStream, ByVal Security As Security)

            Dim binarywriter As New System.IO.BinaryWriter(filestream)
            Dim Login As Login

            'Login Number
            binarywriter.Write(Security.Logins.Count)

            For Each Login In Security.Logins
                'UserName
                binarywriter.Write(Login.UserName)

                'Password
                binarywriter.Write(Login.Password)

                'Level
                binarywriter.Write(CInt(Login.Level))

                'Developer
                binarywriter.Write(Login.Developer)

                'LastLoginDate
                binarywriter.Write(Login.LastLoginDate.ToString)

                'LastLogoutDate
                binarywriter.Write(Login.LastLogoutDate.ToString)

                'AutoLogOut
                binarywriter.Write(Login.AutoLogOut.TotalMilliseconds)

                'IsDefault
                binarywriter.Write(Login.IsDefault)

            Next

            'Security ID        
            binarywriter.Write(Security.ID)

            'Encrypt
            CalvoRix.Utility.Crypto.Encrypt(binarywriter.BaseStream, 55)

            binarywriter.Flush()
            binarywriter.Close()
        End Sub
#End Region

    End Class

End Namespace
