Imports System
Imports System.Text
Imports System.Security
Imports System.Security.Permissions
Imports System.Security.Cryptography

Public Class Crypto
	
#Region " Attributes "

	' for other languages like C# it is written as const. 
	' Control + Shift + J
	' upercase for web apps.
	' Algorithm used in the Cryptography.
	' Other algorithms may not working.
	Private Const ALGORITHM As String = "3DES"

	' Block size used in the Cryptography.
	Private Const BLOCKSIZE As Integer = 64


	' Key size used in the cryptography.
	' other combination will raise errors.
	' Or may not working.
	Private Const KEYSIZE As Integer = 128

#End Region

#Region " Properties "

	' Indexers used for begin the ENCRYPTION process.
	' I will work with set/get properties.
	' so The User easily change or access to the process.
	
	Default Friend ReadOnly Property GetIV(ByVal InitVec As String) As Byte()
           Get
               ' getting the size.
               Dim stringLength As Integer
               Dim vectorLength As Integer = BLOCKSIZE \ 8 - 1

               ' hard coded because the BLOCKSIZE is 64, 64/8-1 it is 7 but the others used information almost 
               ' the same array is a zero based array so if block is 64 array should be 7 with elements from 0 to 7 
               Dim myIV(7) As Byte

               ' Stop right there. Exit the property procedure; that is, do not execute more
               ' code inside this procedure; Immediately and Quickly give me the control back
               If InitVec.Length < 1 Then
                   Return myIV
               End If

               stringLength = InitVec.Length

               ' Limiting the Length of the inputs. 
               ' starting from the block itseld.
               If stringLength > vectorLength Then
                   stringLength = vectorLength
               End If

               For i As Integer = 0 To stringLength - 1
                   ' Convert the codes in to Byte.
                   myIV(i) = Convert.ToByte(InitVec(i))
               Next

               ' Return the new address
               Return myIV
           End Get
       End Property

       Friend ReadOnly Property GetKey(ByVal Key As String) As Byte()
           Get
               ' If we assign the base class to sub classes, 
               ' Then we can freely manipulate it.
               Dim Hash As PasswordDeriveBytes

               ' getting the size.
               Dim tupleLength As Integer = KEYSIZE \ 8 - 1

               ' Temp Key value for the Password hash.
               Dim SaltValue() As Byte = {0, 0, 0, 0, 0, 0, 0, 0}

               ' hard coded because the KEYSIZE is 128, 128/8 - 1 it is 15 but the others used information almost 
               ' the same array is a zero based array so if block is 128 array should be 15 with elements from 0 to 15
               Dim myKey(15) As Byte

               ' Stop right there. Exit the property procedure; that is, do not execute more
               ' code inside this procedure; Immediately and Quickly give me the control back
               If Key.Length < 1 Then
                   Return myKey
               End If

               ' Bind the Temp Key Value 'SaltValue' With the real key to 
               ' construct the New Derived Key with Key Size = 128 with key as Password.
               Hash = New PasswordDeriveBytes(Key, Nothing)

               ' for a more detailed PasswordDeriveBytes. 
               ' http://msdn.microsoft.com/library/en-us/cpref/html/frlrfsystemsecuritycryptographypasswordderivebytesclasstopic.asp?frame=true
               ' CryptDeriveKey is not supported everywhere; a 128-bit key derived from an MD5 hash is the hash itself.
               myKey = MD5.Create().ComputeHash(Encoding.UTF8.GetBytes(Key))

               ' Return the new address
               Return myKey
           End Get
       End Property
       
#End Region
	
#Region " Methods "


       ' Encrypt the text with 3DES and give back the cipher text as hex. 
       ' The callers store the result as a string.
       Public Function Encrypt(ByVal Text As String, ByVal Key As String, ByVal IV As String) As String
           Dim Provider As New TripleDESCryptoServiceProvider
           Dim PlainBytes() As Byte = Encoding.UTF8.GetBytes(Text)

           Provider.BlockSize = BLOCKSIZE
           Provider.KeySize = KEYSIZE
           Provider.Key = GetKey(Key)
           Provider.IV = Me(IV)

           Return ByteToHex(Provider.CreateEncryptor().TransformFinalBlock(PlainBytes, 0, PlainBytes.Length))
       End Function


       ' Decrypt the hex cipher text made by Encrypt back to the text. 
       ' A text that is not the cipher text of this key raises an error.
       Public Function Decrypt(ByVal Text As String, ByVal Key As String, ByVal IV As String) As String
           Dim Provider As New TripleDESCryptoServiceProvider
           Dim CipherBytes() As Byte = HexToByte(Text)

           ' nothing to decrypt.
           If CipherBytes Is Nothing Then
               Return ""
           End If

           Provider.BlockSize = BLOCKSIZE
           Provider.KeySize = KEYSIZE
           Provider.Key = GetKey(Key)
           Provider.IV = Me(IV)

           Return Encoding.UTF8.GetString(Provider.CreateDecryptor().TransformFinalBlock(CipherBytes, 0, CipherBytes.Length))
       End Function


       ' Convert a hex string to a byte array. used by ENCRYPTION, DECRYPTION, Indexers
       Private Function HexToByte(ByVal HexInput As String) As Byte()
           Dim Bytes() As Byte
           Dim lenght As Integer
           Dim count2 As Integer
           Dim count1 As Integer = 1


           Try
               If HexInput.Length > 0 Then
                   ' get the lenght.
                   ' the / 2 it is because in Bytes from the different 
                   ' Ascii codes you can form different HexCodes. you 
                   ' need 2 chars Ascii to represent 1 char.
                   lenght = CInt(HexInput.Length / 2)
                   ReDim Bytes(lenght - 1)

                   For count2 = 0 To lenght - 1
                       Bytes(count2) = Convert.ToByte(Mid(HexInput, count1, 2), 16)
                       ' Moving the 2 chars.
                       count1 += 2
                   Next
                   Return Bytes

               End If
           Catch ex As Exception
               Err.Raise(Err.Number, "Encryption::HexToByte", Err.Description)
           End Try

       End Function


       ' Convert an array of bytes to String 
       ' Then to Hex string. used by ENCRYPTION, DECRYPTION, Indexers
       Private Function ByteToHex(ByVal mBytes() As Byte) As String
           Dim count As Long
           Dim finalString As String

           Try
               ' Verifying the cipherText lenght
               For count = 0 To mBytes.GetLength(0) - 1
                   ' Converting in to hexabytes.
                   If Len(Hex(mBytes(count))) = 1 Then
                       finalString = finalString & "0" & Hex(mBytes(count))
                   Else
                       finalString = finalString & Hex(mBytes(count))
                   End If

               Next

               Return finalString

           Catch ex As Exception
               Err.Raise(Err.Number, "Encryption::ByteToHex", Err.Description)
           End Try

       End Function


#End Region

End Class
