' Saves a Security's logins and ID to a file stream with a BinaryWriter, then passes the stream to
' Crypto.Encrypt with the value 55, and loads it back by reading a BinaryReader over
' Crypto.Decrypt with the same value. Deserialize reads the fields in exactly the order Serialize
' writes them, so any field added, removed or reordered in one method must change the same way in
' the other.
Imports CalvoRix.Client.Access

Namespace Client.Serializer

    Public Class BinarySecuritySerializer

#Region " Serialize "
        ''' <summary>
        ''' Closing the writer at the end also closes the passed file stream, so the caller cannot
        ''' write to it afterwards.
        ''' </summary>
        Public Sub Serialize(ByRef filestream As System.IO.FileStream, ByVal Security As Security)

            Dim binarywriter As New System.IO.BinaryWriter(filestream)
            Dim Login As Login

            'Login Number
            binarywriter.Write(Security.Logins.Count)

            ' Strings are written length-prefixed, dates as their ToString text, and AutoLogOut as
            ' a Double of milliseconds; for example, a 5-minute timeout is stored as 300000.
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

#Region " Deserialize "
        ''' <summary>
        ''' Expects a stream written by Serialize; a truncated or differently ordered stream makes
        ''' the reads below throw or yield wrong values.
        ''' </summary>
        Public Function Deserialize(ByRef filestream As System.IO.FileStream) As Security
            'Decrypt, then read back what Serialize wrote, in the same order
            Dim binaryreader As New System.IO.BinaryReader(CalvoRix.Utility.Crypto.Decrypt(filestream, 55))
            Dim Security As New Security
            Dim Login As Login
            ' A count of zero skips the loop, leaving Logins empty, because For 1 To 0 runs no
            ' iterations.
            Dim Count As Integer = binaryreader.ReadInt32()

            For i As Integer = 1 To Count
                Login = New Login
                Login.UserName = binaryreader.ReadString()
                Login.Password = binaryreader.ReadString()
                ' Level was written as CInt(Login.Level), so the Int32 is cast back to the enum.
                Login.Level = CType(binaryreader.ReadInt32(), Security.LevelOfSecurity)
                Login.Developer = binaryreader.ReadBoolean()
                Login.LastLoginDate = Date.Parse(binaryreader.ReadString())
                Login.LastLogoutDate = Date.Parse(binaryreader.ReadString())
                Login.AutoLogOut = TimeSpan.FromMilliseconds(binaryreader.ReadDouble())
                Login.IsDefault = binaryreader.ReadBoolean()
                Security.Logins.Add(Login)
            Next

            ' The ID follows the last login, matching the write order.
            Security.ID = binaryreader.ReadInt32()
            binaryreader.Close()
            Return Security
        End Function
#End Region

    End Class

End Namespace
