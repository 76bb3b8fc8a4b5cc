' Encrypts text with Rijndael in CBC mode and prints the Base64 ciphertext for one sample word.
' Encrypt turns a built-in passphrase and salt into a 256-bit key with PasswordDeriveBytes (SHA1,
' two iterations). It pairs that key with a fixed ASCII IV and returns the ciphertext as Base64.
Imports system
Imports System.IO
Imports System.Text
Imports System.Security.Cryptography


Public Class MainClass

	Public Sub Main()
		Console.WriteLine(encrypt("Jordan"))
	End Sub

   Public Shared Function Encrypt(ByVal plainText As String) As String
		    Dim passPhrase As String = "ritmblue"
			
	        Const hashAlgorithm As String = "SHA1"	
			Dim saltValue As String = "ochonuevo"
			Const passwordIterations As Integer = 2
			' The IV must be 16 bytes to match the default 128-bit block, so this string needs
			' exactly 16 ASCII characters.
			Dim initVector As String = "@1B2c3D4e5F6g7H8"
			Const keySize As Integer = 256
			Dim initVectorBytes As Byte()
			initVectorBytes = Encoding.ASCII.GetBytes(initVector)
			Dim saltValueBytes As Byte()
			saltValueBytes = Encoding.ASCII.GetBytes(saltValue)
			Dim plainTextBytes As Byte()
			plainTextBytes = Encoding.UTF8.GetBytes(plainText)
			Dim derivedPassword As New PasswordDeriveBytes(passPhrase, saltValueBytes, hashAlgorithm, passwordIterations)
			Dim keyBytes As Byte()
			' 256 \ 8 asks for a 32-byte key.
			keyBytes = derivedPassword.GetBytes(keySize \ 8)
			Dim symmetricKey As New RijndaelManaged()
			symmetricKey.Mode = CipherMode.CBC
			Dim encryptor As ICryptoTransform
			encryptor = symmetricKey.CreateEncryptor(keyBytes, initVectorBytes)
			Dim memoryStream As New MemoryStream()
			Dim cryptoStream As New CryptoStream(memoryStream, encryptor, CryptoStreamMode.Write)
			cryptoStream.Write(plainTextBytes, 0, plainTextBytes.Length)
			' Default PKCS7 padding fills the last block, so the 6-byte "Jordan" becomes 16 bytes,
			' which is 24 Base64 characters.
			cryptoStream.FlushFinalBlock()
			Dim CipherTextBytes As Byte()
			CipherTextBytes = memoryStream.ToArray()
			memoryStream.Close()
			cryptoStream.Close()
			Dim cipherText As String
			cipherText = Convert.ToBase64String(CipherTextBytes)
			Return cipherText
		End Function 
End Class
