' Provides shared and instance helpers for hex text, file hashes, RSA keys, RSA encryption and
' signatures, signing XML files through a chained SHA-256 over their lines, and AES encryption of
' strings and whole files. It also holds older hashes, CRC16, RC2 and 3DES, plus password scoring,
' random numbers, progress bar colouring and a WMI signal query. Every AES string call ends in
' EncryptStringToBytes_Aes or DecryptStringFromBytes_Aes. Those two share the aesIV set by the
' shared constructor and pick their text encoding from BasicFunc.codepg, so both ends must run
' with the same IV and codepg. File encryption cuts the whole file into Blocksize chunks, encrypts
' each chunk separately and follows it with CryptDeli, and DecryptAESFile finds those separators
' again at 16-byte offsets. RSASignXMLFile and IsXMLSigned must hash lines identically, because
' the signature covers only the chain value and not the file text.
Imports System.IO
Imports Microsoft.Win32
Imports System.Numerics
Imports System.Runtime.InteropServices
Imports System.Security.Cryptography
Imports System.Text

Public Class clsCrypto
    Private Declare Function CryptAcquireContext Lib "advapi32.dll" Alias "CryptAcquireContextA" (ByVal phProv As Long, ByVal pszContainer As String, ByVal pszProvider As String, ByVal dwProvType As Long, ByVal dwFlags As Long) As Long
#Region " declarations "
    ''' <summary>
    ''' Passed to RSADecryptMessage as fromJAVA to name the platform that produced the ciphertext;
    ''' only the Java member is tested there.
    ''' </summary>
    Public Enum EncFromOS
        none = 0
        Java = 1
        Windows = 2
        iOS = 3
    End Enum

    ''' <summary>
    ''' ColorProgressbar resolves GradientGreenYellowRed to one of the other three members and then
    ''' passes the member's name to Color.FromName, so each plain member name must stay a known
    ''' color name; renaming one would give an unknown color.
    ''' </summary>
    Public Enum ProgressBarColor
        Green = &H1
        Red = &H2
        Yellow = &H3
        GradientGreenYellowRed = &H4
    End Enum
    '
    Private Const PROV_RSA_FULL As Integer = 1
    '
    Public Shared aesIV(15) As Byte
    ''' <summary>
    ''' VB array bounds are inclusive: aesIV above holds 16 bytes, one AES block as an IV must be,
    ''' aesIV128 holds 8 bytes and aesSalt 17 bytes.
    ''' </summary>
    Public Shared aesIV128(7) As Byte
    ''' <summary>
    ''' aesSalt feeds Rfc2898DeriveBytes in EncryptAESObj only, while aesIV is read by both AES
    ''' string routines, so every AES ciphertext the class makes depends on it.
    ''' </summary>
    Public Shared aesSalt(16) As Byte
    Public Shared textbytes() As Byte
    Public Shared encryptedtextbytes() As Byte
    Public Shared encoder As New UTF8Encoding
    '
    Private Shared Blocksize As Int32 = 1024 * 16 * 4  ' best kept a multiple of the AES block size

    ''' <summary>
    ''' DecryptAESFile compares exactly the first three characters against the file bytes and then
    ''' advances by Len(CryptDeli), so the separator must stay three characters long; changing it
    ''' also makes files encrypted earlier unreadable.
    ''' </summary>
    Public Shared CryptDeli As String = "=|="   ' separator between the AES blocks, whose raw bytes can hold it too
    ''' <summary>
    ''' Bit size for the RSA providers this class creates. It decides the size of new keys in
    ''' RSACreateKeyPair; once FromXmlString loads a key, that key's own size applies instead.
    ''' </summary>
    Public Shared RSAKeyLength As Int32 = 2048
    Public Enum HashLen
        b256 = 256
        b384 = 384
        b512 = 512
    End Enum
#End Region
    '
#Region "hex2txt, txt2hex"
    ''' <summary>
    ''' Runs once before any shared member is used and assigns every aesIV byte and aesSalt indexes
    ''' 0 to 15. All AES calls read these arrays, so changing any byte here makes earlier ciphertext
    ''' undecryptable.
    ''' </summary>
    Shared Sub New()
        aesIV(0) = &H0
        aesIV(1) = &H0
        aesIV(2) = &H0
        aesIV(3) = &H0
        aesIV(4) = &H0
        aesIV(5) = &H0
        aesIV(6) = &H0
        aesIV(7) = &H0
        aesIV(8) = &H0
        aesIV(9) = &H0
        aesIV(10) = &H0
        aesIV(11) = &H0
        aesIV(12) = &H0
        aesIV(13) = &H0
        aesIV(14) = &H0
        aesIV(15) = &H0
        aesSalt(0) = &H0
        aesSalt(1) = &H0
        aesSalt(2) = &H0
        aesSalt(3) = &H0
        aesSalt(4) = &H0
        aesSalt(5) = &H0
        aesSalt(6) = &H0
        aesSalt(7) = &H0
        aesSalt(8) = &H0
        aesSalt(9) = &H0
        aesSalt(10) = &H0
        aesSalt(11) = &H0
        aesSalt(12) = &H0
        aesSalt(13) = &H0
        aesSalt(14) = &H0
        aesSalt(15) = &H0
    End Sub
    '

    Public Shared Function hex2txt(ByVal shex As String) As String
        ' Turns each pair of hex digits into one character with Chr, e.g. "4142" gives "AB". An
        ' odd length or a conversion error is logged and yields an empty result.
        Dim sTX As String = ""

        If shex.Length Mod 2 = 0 Then
            sTX = Space(CInt(Len(shex) / 2))
            Dim i As Integer
            Try
                i = 0
                For i = 1 To Len(shex) Step 2
                    ' The pair starting at i lands at position Int(i/2)+1: i=1 gives 1, i=3 gives
                    ' 2, i=5 gives 3. Val reads the "&h" prefixed pair as a hex number.
                    Mid(sTX, CInt(Int(i / 2) + 1), 1) = Chr(CInt(Val("&h" + Mid(shex, i, 2))))
                Next i
            Catch ex As Exception
                BasicFunc.WriteLog("clsCrypto.hex2txt: " & ex.StackTrace & vbNewLine & ex.Message & vbLf & " sHex: " + shex, BasicFunc.logmode)
                sTX = shex
                sTX = ""
            End Try
        Else
            BasicFunc.WriteLog("clsCrypto.hex2txt: sHex length wrong !" & vbLf & " sHex: " + shex, BasicFunc.logmode)
            sTX = ""
        End If

        Return sTX
    End Function
    ''' <summary>
    ''' Inverse of hex2txt: each character's Asc code becomes two hex digits, with a leading 0 for
    ''' codes below 16, e.g. "A" (65) gives "41" and a tab (9) gives "09". The Mid statement writes
    ''' exactly two positions per character into a buffer sized twice the input.
    ''' </summary>
    Public Shared Function txt2hex(ByVal txt As String) As String
        Dim x As Integer = 0
        Dim vAuf As String = ""
        Dim sTX As String = Space(Len(txt) * 2)

        For x = 1 To Len(txt)
            vAuf = Hex(Asc(Mid(txt, x, 1)))
            If Len(vAuf) = 1 Then vAuf = "0" & vAuf
            Mid(sTX, x * 2 - 1, 2) = vAuf
        Next x

        Return sTX
    End Function

    ''' <summary>
    ''' Computes the SHA-512 digest of the file and passes it through BasicFunc.ByteArray2TextString
    ''' with UTF8, then BasicFunc.TextString2Hex. The result is therefore only comparable with
    ''' strings made by this same path, which chkFileHash does by calling this method again. Read or
    ''' hash errors are logged and give an empty string.
    ''' </summary>
    Public Shared Function crtFileHash(ByVal FiNa As String) As String
        Dim hash As String = ""
        Try
            Dim filebytes() As Byte = BasicFunc.GetFileBinary(FiNa)
            Dim bhash() As Byte = clsCrypto.CreateSHA512Hash(filebytes)
            hash = BasicFunc.ByteArray2TextString(bhash, , CodePages.UTF8)
            hash = BasicFunc.TextString2Hex(hash)
        Catch ex As Exception
            BasicFunc.WriteLog("clsCrypto.crtFileHash: " & ex.StackTrace & vbNewLine & ex.Message, BasicFunc.logmode)
            hash = ""
        End Try
        Return hash
    End Function
    ''' <summary>
    ''' Recomputes the value with crtFileHash and compares the strings with =, so the stored hash
    ''' must itself come from crtFileHash.
    ''' </summary>
    Public Shared Function chkFileHash(ByVal FiNa As String, ByVal hash As String) As Boolean
        ' returns true, if FiNa matches hash, and false otherwise
        Dim ret As Boolean = False
        Try
            Dim thash As String = crtFileHash(FiNa)
            If thash = hash Then ret = True
        Catch ex As Exception
            BasicFunc.WriteLog("clsCrypto.chkFileHash: " & ex.StackTrace & vbNewLine & ex.Message, BasicFunc.logmode)
            ret = False
        End Try
        Return ret
    End Function
#End Region
    '
#Region "RSA"
    ''' <summary>
    ''' Generates a new key pair of keylen bits, or RSAKeyLength when keylen is zero or negative,
    ''' and returns both halves as XML through the ByRef parameters. The provider is constructed
    ''' before the Try, so an unsupported size throws to the caller instead of returning False.
    ''' </summary>
    Public Function RSACreateKeyPair(ByRef xmlPrivateKey As String, ByRef xmlPublicKey As String, Optional ByVal keylen As Int32 = 0) As Boolean
        If keylen <= 0 Then keylen = RSAKeyLength

        Dim objRSA As New Security.Cryptography.RSACryptoServiceProvider(keylen) ' Create the RSA class object
        Try
            ' ToXmlString(True) includes the private parameters, while ToXmlString(False) holds
            ' only the modulus and exponent, which is all RSAEncryptMessage and RSASignChk need.
            xmlPrivateKey = objRSA.ToXmlString(True) ' private key as XML string

            xmlPublicKey = objRSA.ToXmlString(False) ' public key as XML string
            Return True
        Catch ex As Exception
            BasicFunc.WriteLog("error in clsCrypto.RSACreateKeyPair: " & ex.StackTrace & vbNewLine & ex.Message, BasicFunc.logmode, Err.Number)
            Return False
        End Try
    End Function
    '
    Public Function RSAEncryptMessage(ByVal txtMessageToEncrypt As String, ByVal xmlPublicKey As String, Optional toJAVA As Boolean = False) As String
        ' Encrypts the UTF-8 bytes of the message with the public key and returns Base64.
        ' Encrypt(..., False) uses PKCS#1 v1.5 padding, which allows at most the key size in bytes
        ' minus 11. For a 2048-bit key that is 245 bytes, so longer text fails, is logged and
        ' gives an empty string. The key import sits before the Try, so malformed key XML throws
        ' to the caller.
        Dim encryptedTextAsString As String = ""
        Dim objRSA2 As New Security.Cryptography.RSACryptoServiceProvider(RSAKeyLength) ' Declare an object variable that points to the RSA provider object

        'Set a byte variable to equal the string value that we want to encrypt

        Dim bytValue() As Byte = System.Text.UTF8Encoding.UTF8.GetBytes(txtMessageToEncrypt)
        ' Declare an array to store the encrypted bytes
        Dim bytEncryptedData() As Byte

        '  Load the public key information from the xmlPublicKey variable declared as a string
        objRSA2.FromXmlString(xmlPublicKey)

        Try
            ' Encrypt the message using the Encrypt method of the RSA object

            bytEncryptedData = objRSA2.Encrypt(bytValue, False)
            ' With toJAVA the ciphertext bytes are reversed before Base64, so the receiver must
            ' reverse them back before decrypting.
            If toJAVA Then Array.Reverse(bytEncryptedData)

            encryptedTextAsString = Convert.ToBase64String(bytEncryptedData)

        Catch ex As Exception
            BasicFunc.WriteLog("error in clsCrypto.RSAEncryptMessage: " & ex.StackTrace & vbNewLine & ex.Message, BasicFunc.logmode, Err.Number)
        End Try
        objRSA2 = Nothing
        Return encryptedTextAsString
    End Function
    ''' <summary>
    ''' Base64-decodes the text, decrypts it with the private key using PKCS#1 v1.5 padding and
    ''' reads the bytes as UTF-8. Decoding and key import happen before the Try, so bad Base64 or
    ''' bad key XML throw to the caller. Decryption errors, such as a wrong key or damaged data, are
    ''' logged and give an empty string.
    ''' </summary>
    Public Function RSADecryptMessage(ByVal txtMessageToDecrypt As String, ByVal xmlPrivateKey As String, Optional ByVal fromJAVA As EncFromOS = EncFromOS.none) As String
        Dim RSAObj As New Security.Cryptography.RSACryptoServiceProvider(RSAKeyLength) ' Declare an object variable that points to the RSA provider object

        Dim bytValueDecrypt() As Byte = Encoding.UTF8.GetBytes(txtMessageToDecrypt)
        ' A string not ending in '=' gets one '=' appended. That only forms valid Base64 when
        ' exactly one padding character was missing: bytes {1,2} encode as "AQI=", so "AQI"
        ' becomes "AQI=" again.
        If BasicFunc.Right_(txtMessageToDecrypt, 1) = "=" Then ' already padded
            bytValueDecrypt = Convert.FromBase64String(txtMessageToDecrypt)
        Else
            bytValueDecrypt = Convert.FromBase64String(txtMessageToDecrypt + "=") ' needed padding 
        End If

        Dim bypass As Byte = 0

        RSAObj.FromXmlString(xmlPrivateKey)

        Dim DecryptedData As String = ""   ' has to be string, so it remains unicode 
        Try
            If fromJAVA = EncFromOS.Java Then
            End If

            Dim decryptedBytes() As Byte = RSAObj.Decrypt(bytValueDecrypt, False)

            DecryptedData = System.Text.Encoding.UTF8.GetChars(decryptedBytes)
        Catch ex As Exception
            BasicFunc.WriteLog("error in clsCrypto.RSADecryptMessage: " & ex.StackTrace & vbNewLine & ex.Message, BasicFunc.logmode, Err.Number)
            DecryptedData = ""
        End Try
        Return DecryptedData
    End Function
    '
    Public Function RSADecryptMessageFromJava(ByVal txtMessageToDecrypt As String, ByVal xmlPrivateKey As String, Optional fromJAVA As Boolean = False) As String
        ' Decrypts Base64 RSA ciphertext through a provider bound to a named CryptoAPI key
        ' container of type PROV_RSA_FULL. With a container name set, the provider keeps its key
        ' in that container by default, and FromXmlString replaces it with the given private key
        ' on every call. Unlike RSADecryptMessage, no '=' padding is added. Decoding happens
        ' before the Try, so malformed Base64 throws to the caller, while decryption errors give
        ' an empty string.
        Dim decryptedTextAsString As String = ""
        Dim myProviderNumber As Int32 = PROV_RSA_FULL
        Dim myContainerName As String = "{myCryptoAPIkeycontainername}"
        Dim myProviderName As Int32 = 1 ' MS_ENHANCED_PROV_A      = "Microsoft Strong Cryptographic Provider"

        'Create the CSPParameters object
        Dim cspParams As New CspParameters(myProviderNumber)
        cspParams.KeyContainerName = myContainerName

        Dim rSAalg2 As New RSACryptoServiceProvider(cspParams)
        rSAalg2.FromXmlString(xmlPrivateKey)
        '  the ciphertext comes base64 encoded
        Dim fStr As String = txtMessageToDecrypt
        Dim dataToDecrypt() As Byte = Convert.FromBase64String(fStr)

        Try
            '   Decrypt the data contained in the dataToDecrypt array

            Dim decryptDataBytes() As Byte = rSAalg2.Decrypt(dataToDecrypt, False)
            decryptedTextAsString = System.Text.Encoding.UTF8.GetString(decryptDataBytes)

        Catch ex As Exception
            BasicFunc.WriteLog("error in clsCrypto.RSADecryptMessageFromJava: " & ex.StackTrace & vbNewLine & ex.Message, BasicFunc.logmode, Err.Number)
        End Try
        Return decryptedTextAsString
    End Function
    '
    Public Shared Function RSASign(ByVal txtSignatur As String, ByRef xmlPrivateKey As String, Optional ByVal KeyLen As Int32 = 0) As String
        ' Signs the UTF-8 bytes of the text with SHA-256 and PKCS#1 v1.5 and returns the signature
        ' as Base64. A 2048-bit key yields 256 bytes, which is 344 Base64 characters. KeyLen only
        ' sizes the provider before FromXmlString loads the key. Any failure is logged and yields
        ' an empty string.
        If KeyLen = 0 Then KeyLen = RSAKeyLength
        Dim RSAObj As New Security.Cryptography.RSACryptoServiceProvider(KeyLen) ' Declare an object variable that points to the RSA provider object

        'Set a byte variable to equal the string value that we want to sign
        Dim bytValue() As Byte = System.Text.Encoding.UTF8.GetBytes(txtSignatur)
        Dim thesig As String = ""
        Try
            '   Load the private key information from the xmlPrivateKey variable declared as a string
            RSAObj.FromXmlString(xmlPrivateKey)
            Dim bytEncryptedData() As Byte = RSAObj.SignData(bytValue, GetType(SHA256))
            thesig = Convert.ToBase64String(bytEncryptedData)
        Catch ex As Exception
            BasicFunc.WriteLog("Error in clsCrypto.RSASign: " & ex.StackTrace & vbNewLine & ex.Message, BasicFunc.logmode, Err.Number)
        End Try
        Return thesig
    End Function
    '
    Public Shared Function RSASignChk(ByVal txttoCheck As String, ByVal txtSignatur As String, ByRef xmlPublicKey As String) As Boolean
        ' Returns VerifyData's result. Any exception, such as bad Base64 or bad key XML, is logged
        ' and counts as not verified.
        Dim RSAObj As New Security.Cryptography.RSACryptoServiceProvider(RSAKeyLength) ' Declare an object variable that points to the RSA provider object
        ' The text is encoded with BasicFunc.TextString2ByteArray here but with
        ' Encoding.UTF8.GetBytes in RSASign, and both must produce the same bytes for a signature
        ' to check out.
        Dim bytValue() As Byte = BasicFunc.TextString2ByteArray(txttoCheck, CodePages.UTF8)
        Try
            Dim bytEncryptedData() As Byte = Convert.FromBase64String(txtSignatur)

            RSAObj.FromXmlString(xmlPublicKey)
            Return RSAObj.VerifyData(bytValue, GetType(SHA256), bytEncryptedData)
        Catch ex As Exception
            BasicFunc.WriteLog("error in clsCrypto.RSASignChk: " & ex.StackTrace & vbNewLine & ex.Message, BasicFunc.logmode, Err.Number)
            Return False
        End Try
    End Function
    '
    Public Shared Function RSASignXMLFile(ByVal XMLFiNa As String, ByVal PrivateKey As String) As Boolean
        ' Signs an XML file in place. Any line holding the signature comment is first reduced to
        ' the empty tag, then each non-empty line is folded into a running SHA-256 chain. The
        ' chain value is signed with RSASign, and the file is rewritten with the signature inside
        ' that tag. IsXMLSigned repeats the same chain, so both must treat lines, empty lines and
        ' the tag identically. Any exception returns False without logging.
        Dim txt As String = ""
        Dim plaintxt As String = ""
        Dim sig As String = ""
        Dim i, L As Int32
        Dim patched As Boolean = False
        Dim ret As Boolean
        '
        If PrivateKey.Length = 0 Then Return False
        Dim xmll() As String
        Try
            xmll = BasicFunc.GetTextFile2Array(XMLFiNa, 8)
            txt = "" ' create new file
            For i = 0 To UBound(xmll)
                ' Blanking the tag line before hashing keeps the old signature out of the chain,
                ' so re-signing an already signed file hashes the same content as the first time.
                ' InStr with CompareMethod.Text matches the tag regardless of case.
                If (InStr(xmll(i), "<!--signature:", CompareMethod.Text) > 0) Then
                    xmll(i) = "<!--signature:-->"
                    patched = True
                End If
                ' Empty lines are left out of the chain, so blank lines can be added or removed
                ' without changing the signature.
                If xmll(i).Length > 0 Then
                    plaintxt += xmll(i) & vbNewLine
                    ' In each chain step, txt becomes the text form of SHA256(UTF-8(txt & line)).
                    ' For lines "a" and "b", h1 is the hash of "a", then h2 is the hash of h1 &
                    ' "b". The result therefore depends on every non-empty line and on their
                    ' order.
                    Dim chain As String = txt & xmll(i)
                    Dim bchain() As Byte = CreateSHA256Hash(BasicFunc.TextString2ByteArray(chain, CodePages.UTF8))
                    txt = BasicFunc.ByteArray2TextString(bchain, , CodePages.UTF8)
                End If
            Next i
            ' Without a tag line there is nowhere to put the signature. The method adds the
            ' comment through modXML.addXMLComment, rereads the file and rebuilds the chain from
            ' the new line list, which then contains the tag.
            If patched = False Then ' no <!--signature:--> tag in input file
                modXML.addXMLComment(XMLFiNa, "signature:")
                plaintxt = BasicFunc.GetTextFile(XMLFiNa, 8)
                xmll = BasicFunc.GetTextFile2Array(XMLFiNa, 8)
                txt = ""
                For i = 0 To UBound(xmll)
                    If xmll(i) Is Nothing Then xmll(i) = ""
                    If InStr(xmll(i), "<!--signature:", CompareMethod.Text) > 0 Then xmll(i) = "<!--signature:-->"
                    If xmll(i).Length > 0 Then
                        Dim chain As String = txt & xmll(i)
                        txt = BasicFunc.ByteArray2TextString(CreateSHA256Hash(BasicFunc.TextString2ByteArray(chain, CodePages.UTF8)), , CodePages.UTF8)
                    End If
                Next i
            End If
            txt = txt.Trim(vbNewLine)
            ' The signature covers the chain text, not the file text itself.
            sig = RSASign(txt, PrivateKey)
            '
            txt = "" ' create new file
            L = UBound(xmll)
            For i = 0 To UBound(xmll)
                ' The whole tag line is replaced, so anything else written on that line is dropped
                ' from the output.
                If (InStr(xmll(i), "<!--signature:", CompareMethod.Text) > 0) Then
                    xmll(i) = "<!--signature:" & sig & "-->"
                    patched = True
                End If
                txt += xmll(i) & vbNewLine
            Next i
            txt = txt.Trim(vbNewLine)
            ' The signed text goes to a .sig file first and only replaces the original when
            ' PutTextFile returns 0. Otherwise the partial .sig file is deleted and the original
            ' stays as it was.
            If BasicFunc.PutTextFile(XMLFiNa & ".sig", txt) = 0 Then
                BasicFunc.MoveFile(XMLFiNa & ".sig", XMLFiNa)
                ret = True
            Else
                Kill(XMLFiNa & ".sig")
                ret = False
            End If

        Catch ex As Exception
            ret = False
        End Try
        Return ret
    End Function
    ''' <summary>
    ''' Verifies a file signed by RSASignXMLFile. It takes the signature out of the tag line, blanks
    ''' that line to the empty tag, rebuilds the same SHA-256 line chain and checks the signature
    ''' with ModLANLETRA.app4eyesPubRSAKey. If several lines carry the tag, the last one's signature
    ''' is used, and lines read as Nothing count as empty. Numbered labels let the catch block log
    ''' the failing step through Err.Erl.
    ''' </summary>
    Public Shared Function IsXMLSigned(ByVal XMLFina As String) As Boolean
        Dim ret As Boolean = False
        Dim sig As String = ""
        Dim txt As String = ""
        Dim i As Int32 = 0
        Dim xmll() As String
        Try
10:         xmll = BasicFunc.GetTextFile2Array(XMLFina, 8)
            Dim ticks As Long = Now.Ticks
            ' A file that could not be read yields Nothing here and counts as not signed.
            If Not xmll Is Nothing Then
20:             txt = ""
                For i = 0 To UBound(xmll)
30:                 If xmll(i) Is Nothing Then xmll(i) = ""
40:                 If InStr(xmll(i), "<!--signature:", CompareMethod.Text) > 0 Then
50:                     sig = Replace(xmll(i), "<!--signature:", "", 1, -1, CompareMethod.Text)
60:                     sig = Replace(sig, "-->", "", 1, -1, CompareMethod.Text)
70:                     sig = Trim(sig)
80:                     xmll(i) = "<!--signature:-->"
                    End If
90:                 If xmll(i).Length > 0 Then
                        Dim chain As String = txt & xmll(i)
                        Dim bchain() As Byte = CreateSHA256Hash(BasicFunc.TextString2ByteArray(chain, CodePages.UTF8))
                        txt = BasicFunc.ByteArray2TextString(bchain, , CodePages.UTF8)
                    End If
                Next
100:            ticks = Now.Ticks
120:            ret = RSASignChk(txt, sig, ModLANLETRA.app4eyesPubRSAKey)
            Else
                ret = False
            End If
        Catch ex As Exception
            BasicFunc.WriteLog("clsCrypto.IsXMLSigned: " & ex.StackTrace & vbNewLine & ex.Message, BasicFunc.logmode, , Err.Erl)
        End Try
        Return ret
    End Function

#End Region
    '
#Region "Encryption de/encryption"
    ' AES text encryption
    Public Shared Function EncryptAESString2String(ByVal was As String, ByVal aesKey() As Byte) As String
        ' Nothing or empty input yields an empty string without encrypting.
        If IsNothing(was) Then Return ""
        If was.Length = 0 Then Return ""
        Dim sret As String = ""
        ' The text goes out as UTF-8 bytes, and EncryptAES turns them back into text with the
        ' _Default code page before encrypting. The ciphertext bytes then become a string through
        ' the ANSI code page, which DecryptAESString2String reverses with ANSI.
        Dim boret() As Byte = EncryptAES(BasicFunc.TextString2ByteArray(was, CodePages.UTF8), aesKey)
        sret = BasicFunc.ByteArray2TextString(boret, , CodePages.ANSI)
        Return sret
    End Function
    '
    Function EncryptAESObj(ByVal Original As Object, ByVal aesKey() As Byte, Optional ByVal AESKeySize As Integer = 256) As Object
        '
        Dim derivedKey As Rfc2898DeriveBytes = New Rfc2898DeriveBytes(BasicFunc.ByteArray2TextString(aesKey, , CodePages.UTF8), aesSalt)
        ' Derives a 32-byte key with Rfc2898DeriveBytes from the key bytes read as UTF-8 text and
        ' aesSalt, using its defaults of HMAC-SHA1 and 1000 iterations. It then encrypts with
        ' 128-bit blocks and aesIV. KeySize is set first so that KeySize \ 8 asks GetBytes for 32
        ' bytes.
        Dim crypto As AesManaged = New AesManaged()
        crypto.KeySize = 256
        crypto.Key = derivedKey.GetBytes(crypto.KeySize \ 8)
        crypto.BlockSize = 128
        crypto.IV = aesIV
        Dim objMemoryStream As New MemoryStream

        Try
            Dim encrypt As New CryptoStream(objMemoryStream, crypto.CreateEncryptor, Security.Cryptography.CryptoStreamMode.Write)

            encrypt.Write(CType(Original, Byte()), 0, Original.Length)
            encrypt.FlushFinalBlock()

            ' Returns the MemoryStream itself rather than a byte array, so callers read the
            ' ciphertext from it, e.g. with ToArray. Original must be a Byte array; otherwise the
            ' cast throws and Nothing is returned.
            Return objMemoryStream
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Converts the bytes to text with Byte2Txt on the _Default code page, then encrypts that text
    ''' with EncryptStringToBytes_Aes, which encodes it again per BasicFunc.codepg. The original
    ''' bytes come back only when those two mappings agree for every byte value. Empty input returns
    ''' Nothing, and after a caught exception the result is the one-element array {0}.
    ''' </summary>
    Public Shared Function EncryptAES(ByVal Original() As Byte, ByVal aesKey() As Byte, Optional ByVal AESKeySize As Integer = 256) As Byte()
        Dim txt As String = ""
        Dim ret As String = ""
        Dim ret2 As String = ""
        Dim retb() As Byte = {0}
        Try
            If Original.Length > 0 Then
10:             Dim txtOriginal As String = clsCrypto.Byte2Txt(Original)
20:             retb = clsCrypto.EncryptStringToBytes_Aes(txtOriginal, aesKey, AESKeySize)
            Else
                retb = Nothing
            End If
        Catch ex As Exception
            BasicFunc.WriteLog("error in clsCrypto.EncryptAES: " & ex.Message, BasicFunc.logmode, Err.Number, Err.Erl)
        End Try
        Return retb
    End Function
    '
    Public Shared Function EncryptAESFolder(ByVal FolNa As String, ByVal aesKey() As Byte) As Boolean
        ' Encrypts every file GetSubFiles returns into name.aes and moves it back over the
        ' original, so files are replaced in place and a second run encrypts them again. A failing
        ' file is left unchanged, makes the result False and does not stop the loop.
        Dim ret As Boolean = True
        Dim FiNas() As String = BasicFunc.GetSubFiles(BasicFunc.AddSlash(FolNa), "*.*")
        Dim x As Int32 = 0
        For x = 0 To UBound(FiNas)
            If clsCrypto.EncryptAESFile(FiNas(x), FiNas(x) + ".aes", aesKey) Then
                BasicFunc.MoveFile(FiNas(x) + ".aes", FiNas(x))
            Else
                ret = False
            End If
        Next

        Return ret
    End Function
    ''' <summary>
    ''' Reads the whole file and cuts it into chunks of Blocksize bytes (65536). Each chunk is
    ''' turned into text with code page 1252, encrypted with EncryptStringToBytes_Aes and followed
    ''' by CryptDeli. The output is written once, after all chunks are done. A missing source file
    ''' returns False, and errors are logged and return False.
    ''' </summary>
    Public Shared Function EncryptAESFile(ByVal FiNa As String, ByVal toFileName As String, ByVal aesKey() As Byte, Optional ByVal HexOut As Boolean = False) As Boolean
        Dim ret As Boolean = False
        Dim cnt As Int32 = 0 ' total bytes
        Dim dat(Blocksize - 1) As Byte
        Dim txt As String = ""
        Dim bigbin() As Byte
        Dim bytes As Int32 = 0
        Dim read As Int32 = Blocksize
        Dim bigstring() As Byte = Nothing
        Try
            If BasicFunc.FileEx(FiNa) = True Then
                bigbin = BasicFunc.GetFileBinary(FiNa)
                bytes = UBound(bigbin) + 1
                ' Clips the first read to the file size, so a 1000-byte file is read as one
                ' 1000-byte chunk.
                If cnt + read > bytes Then read = bytes - cnt
                ' READ a maximum of BLocksize !
                While cnt < bytes
                    ' dat is resized to the current chunk length so GetString below sees no stale
                    ' bytes left over from a larger earlier chunk.
                    ReDim dat(read - 1)
                    txt = Space(read)
                    Array.Copy(bigbin, cnt, dat, 0, read) ' 
                    ' the ANSI code page, as Encoding.Default is on Windows: Mono's default, UTF-8, can't carry every byte
                    txt = System.Text.Encoding.GetEncoding(1252).GetString(dat)
                    If cnt = bytes Then
                        txt = BasicFunc.Left_(txt, bytes Mod read)
                        read = txt.Length
                    End If

                    ' Each chunk is encrypted on its own with the same key and IV. PKCS7 padding
                    ' makes every ciphertext a multiple of 16 bytes, which DecryptAESFile relies
                    ' on to find the separators.
                    bigstring = BasicFunc.ByteArrayAppend(bigstring, EncryptStringToBytes_Aes(txt, aesKey))
                    bigstring = BasicFunc.ByteArrayAppend(bigstring, Txt2Byte(CryptDeli))

                    cnt += read
                    ' Shrinks the last read to what is left. For a 150000-byte file, chunks start
                    ' at 0, 65536 and 131072, and the last one is 150000 - 131072 = 18928 bytes,
                    ' giving three ciphertexts each followed by CryptDeli.
                    If cnt + read > bytes Then read = bytes - cnt
                End While
                ret = BasicFunc.PutFileBinary(toFileName, bigstring)
                Return ret
            Else
                Return False
            End If
        Catch ex As Exception
            BasicFunc.WriteLog("error in clsCrypto.EncryptAESFile: " & ex.StackTrace & vbNewLine & ex.Message, BasicFunc.logmode, Err.Number)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Produces the same output layout as EncryptAESFile, but builds each chunk character by
    ''' character with Chr. The last chunk's length is taken as bytes Mod Blocksize, so for 150000
    ''' bytes it is 150000 Mod 65536 = 18928. Chr maps bytes 128 to 255 through the current ANSI
    ''' code page rather than a fixed code page 1252.
    ''' </summary>
    Public Shared Function EncryptAESFile_(ByVal FiNa As String, ByVal toFileName As String, ByVal aesKey() As Byte, Optional ByVal HexOut As Boolean = False) As Boolean
        ' encrypts FiNa into toFileName in several blocks, so a disk error does not spoil the whole file
        Dim ret As Boolean = False
        Dim read As Int32 = 0
        Dim cnt As Int32 = 0 ' total bytes
        Dim txt As String
        Dim bigbin() As Byte
        Dim bytes As Int32 = 0
        Dim cnt2 As Int32
        Dim bigstring() As Byte = Nothing
        Try
            bigbin = BasicFunc.GetFileBinary(FiNa)
            bytes = UBound(bigbin) + 1
            While cnt < bytes
                txt = Space(Blocksize)
                cnt2 = 0
                While cnt2 < Blocksize And cnt < bytes
                    Mid(txt, cnt2 + 1, 1) = Chr(bigbin(cnt))
                    cnt += 1
                    cnt2 += 1
                End While
                If cnt = bytes Then
                    txt = BasicFunc.Left_(txt, bytes Mod Blocksize)
                End If

                bigstring = BasicFunc.ByteArrayAppend(bigstring, EncryptStringToBytes_Aes(txt, aesKey))
                bigstring = BasicFunc.ByteArrayAppend(bigstring, Txt2Byte(CryptDeli))
            End While
            ret = BasicFunc.PutFileBinary(toFileName, bigstring)
        Catch ex As Exception
            BasicFunc.WriteLog("error in clsCrypto.EncryptAESFile: " & ex.StackTrace & vbNewLine & ex.Message, BasicFunc.logmode, Err.Number)
            ret = False
        End Try
        Return ret
    End Function
    '
    Public Shared Function DecryptAESString2String(ByVal was As String, ByVal aesKey() As Byte) As String
        ' Reverses EncryptAESString2String: the string is turned back into ciphertext bytes with
        ' the ANSI code page and then decrypted.
        Return DecryptAES(BasicFunc.TextString2ByteArray(was, CodePages.ANSI), aesKey)
    End Function
    '
    Shared Function DecryptAESObj(ByVal Encrypted As Object, ByVal aesKey() As Byte, Optional ByVal AESKeySize As Integer = 256) As Object
        ' 25.02.2018
        Try
            Dim crypto As RijndaelManaged = Nothing
            Dim encrypt As New System.Text.UTF8Encoding
            Dim objMemoryStream As New MemoryStream
            Dim Decrypt As New CryptoStream(objMemoryStream, crypto.CreateDecryptor, Security.Cryptography.CryptoStreamMode.Read)

            Decrypt.Read(encrypt.GetBytes(Encrypted), 0, Encrypted.Length)

            Return objMemoryStream

        Catch ex As Exception
            BasicFunc.WriteLog("clsCrypto.DecryptAESObj: " & ex.StackTrace & vbNewLine & ex.Message, BasicFunc.logmode)
            Return Nothing
        End Try
    End Function
    '
    Public Shared Function DecryptAES(ByVal EncryptedText() As Byte, ByVal aesKey() As Byte, Optional ByVal AESKeySize As Integer = 256) As String
        ' Empty input gives an empty string; otherwise the text comes from
        ' DecryptStringFromBytes_Aes, which also returns an empty string when decryption fails. A
        ' Nothing array throws at the Length check, which is logged, and the result stays empty.
        Dim ret As String = ""

        Try
            If EncryptedText.Length > 0 Then
                ret = DecryptStringFromBytes_Aes(EncryptedText, aesKey, AESKeySize)
            Else
                ret = ""
            End If
        Catch ex As Exception
            BasicFunc.WriteLog("error in clsCrypto.DecryptAES: " & ex.Message, BasicFunc.logmode, Err.Number)
        End Try
        Return ret
    End Function
    '
    Public Shared Function DecryptAESFile(ByVal FiNa As String, ByVal toFileName As String, ByVal aesKey() As Byte, Optional ByVal HexOut As Boolean = False, Optional ByVal OverwriteIfExist As Boolean = False) As Boolean
        ' Splits the encrypted file at each CryptDeli that sits on a 16-byte boundary of the
        ' current block, decrypts each block with DecryptAES and writes the joined plaintext bytes
        ' to toFileName in one call. An existing target is refused unless OverwriteIfExist is set.
        ' The first block that decrypts to nothing aborts with False before anything is written.
        Dim ret As Boolean = False
        Dim cnt As Int32 = 0
        Dim cnt2 As Int32 = 0
        Dim bigDecBin() As Byte
        Dim bytes As Int32 = 0
        Dim read As Int32 = 0

        Dim bigDecString() As Byte = Nothing
        Try
            If Not OverwriteIfExist And BasicFunc.FileEx(toFileName, False) Then Return False ' 05.07.2018
            If BasicFunc.FileEx(FiNa) = True Then
                bigDecBin = BasicFunc.GetFileBinary(FiNa)
                bytes = UBound(bigDecBin) + 1
                cnt = 0
                While cnt < bytes
                    cnt2 = 0
                    ' The bound keeps cnt + cnt2 + 2 inside the array, so the three-byte
                    ' comparison never reads past the end.
                    While cnt2 + cnt < bytes - Len(CryptDeli) + 1
                        ' An AES block is a whole number of 16-byte blocks, so the separator's bytes inside
                        ' one (any byte value can occur there) don't end it.
                        If bigDecBin(cnt + cnt2) = Asc(Mid(CryptDeli, 1, 1)) And bigDecBin(cnt + cnt2 + 1) = Asc(Mid(CryptDeli, 2, 1)) And bigDecBin(cnt + cnt2 + 2) = Asc(Mid(CryptDeli, 3, 1)) And cnt2 Mod 16 = 0 Then
                            Exit While
                        End If
                        cnt2 += 1
                    End While
                    ' cnt2 is now the ciphertext length of this block. With UTF-8, a full
                    ' 65536-byte ASCII chunk plus the 3-byte preamble StreamWriter writes is 65539
                    ' bytes. That is padded to 65552 = 4097 × 16, so the separator is found at
                    ' cnt2 = 65552, which passes the Mod 16 test.
                    Dim dat(cnt2 - 1) As Byte
                    Dim x As Int32
                    For x = 0 To cnt2 - 1
                        dat(x) = bigDecBin(x + cnt)
                    Next

                    cnt += cnt2
                    ' Each block must be followed by CryptDeli, as EncryptAESFile writes it. This
                    ' loop steps forward to the separator and the next line skips it; without one
                    ' the index runs past the end and the caught exception returns False.
                    While CryptDeli <> Chr(bigDecBin(cnt)) & Chr(bigDecBin(cnt + 1)) & Chr(bigDecBin(cnt + 2))
                        cnt += 1
                    End While
                    cnt += Len(CryptDeli)

                    Dim dectxt As String = clsCrypto.DecryptAES(dat, aesKey)
                    If dectxt.Length = 0 Then Return False ' block could not be decrypted
                    ' Decrypted text goes back to bytes through the _Default code page. The
                    ' original file bytes return only when this mapping inverts the code page 1252
                    ' mapping used in EncryptAESFile and BasicFunc.codepg matches the value used
                    ' at encryption.
                    bigDecString = BasicFunc.ByteArrayAppend(bigDecString, BasicFunc.TextString2ByteArray(dectxt, CodePages._Default))
                End While
                BasicFunc.PutFileBinary(toFileName, bigDecString, OverwriteIfExist)
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            BasicFunc.WriteLog("error in clsCrypto.DecryptAESFile: " & ex.StackTrace & vbNewLine & ex.Message, BasicFunc.logmode, Err.Number)
            Return False
        End Try
    End Function
#End Region
    '
#Region "Engr"
    ''' <summary>
    ''' Encrypts text with AES using the Aes defaults, CBC mode and PKCS7 padding, with the shared
    ''' aesIV, and returns the ciphertext bytes. The text is encoded with the encoding chosen from
    ''' BasicFunc.codepg, so DecryptStringFromBytes_Aes must run with the same codepg. Any
    ''' AESKeySize other than 256 selects AES-128. Empty text throws ArgumentNullException to the
    ''' caller.
    ''' </summary>
    Public Shared Function EncryptStringToBytes_Aes(ByVal plainText As String, ByVal Key() As Byte, Optional ByVal AESKeySize As Integer = 256) As Byte()
10:     Dim kl As Int32 = 32
20:     If AESKeySize <> 256 Then
30:         kl = 16
40:         AESKeySize = 128
        End If
        Dim i As Integer = 0
        Dim nopwd As Int32 = 0
        Dim t() As Byte
        '
        Dim encoder As Encoding = Encoding.UTF8 '  default UTF8 
        ' A key of the wrong length is adjusted: its bytes up to kl are kept, and each remaining
        ' position i is filled with i Mod 255 + 1. A 20-byte key for AES-256 keeps bytes 0 to 19
        ' and gets the values 21 to 32 at positions 20 to 31; a 40-byte key is cut to 32. ReDim
        ' gives the parameter a new array, so the caller's array is not changed.
        ' DecryptStringFromBytes_Aes applies the same rule, so both derive the same key.
        Dim encryptedBytes() As Byte = Nothing
50:     BasicFunc.WriteLog("do clsCrypto.EncryptStringToBytes_AES: " & Len(plainText) & " chars", 1100)
60:     If Key.Length <> kl Then ' Key.Length must be 32 or AESKeySize/8
70:         t = Key
80:         nopwd = t.Length
90:         If nopwd > kl Then nopwd = kl
            ' probably because aesKey was longer than needed
100:        ReDim Key(kl - 1)
110:        For i = 0 To nopwd - 1
120:            Key(i) = t(i)
            Next
130:        For i = nopwd To kl - 1
140:            Key(i) = CByte(i Mod 255 + 1)
            Next

        End If
150:    If plainText Is Nothing OrElse plainText.Length <= 0 Then
160:        Throw New ArgumentNullException("plainText")
        End If
170:    If Key Is Nothing OrElse Key.Length <= 0 Then
180:        Throw New ArgumentNullException("Key")
        End If
190:    If aesIV Is Nothing OrElse aesIV.Length <= 0 Then
200:        Throw New ArgumentNullException("Key")
        End If
        ' Chooses the text encoding from BasicFunc.codepg, and an unlisted value keeps UTF-8. The
        ' same table appears in DecryptStringFromBytes_Aes, and the two must stay in step.
        Select Case BasicFunc.codepg
            Case CodePages.UTF7
210:            encoder = Encoding.UTF7
            Case CodePages.UTF8
220:            encoder = Encoding.UTF8
            Case CodePages.Unicode
230:            encoder = Encoding.Unicode
            Case CodePages.iso_8859_1
240:            encoder = Encoding.GetEncoding(28591)
            Case CodePages.ANSI
250:            encoder = Encoding.GetEncoding(1252)
            Case CodePages.ASCII
260:            encoder = Encoding.ASCII
            Case CodePages.CP437
270:            encoder = Encoding.GetEncoding(437)
            Case CodePages.UTF32
280:            encoder = Encoding.UTF32
            Case CodePages._Default
290:            encoder = Encoding.Default
        End Select

        ' Create an Aes object with the specified key and aesIV. 
300:    Using aesAlg As Aes = Aes.Create()
            ' Aes.Create gives CBC mode with PKCS7 padding by default, which matches the
            ' AesCryptoServiceProvider used for decryption.
            With aesAlg
310:            .KeySize = AESKeySize
320:            .Key = Key
330:            .IV = aesIV
                ' Create an encryptor to perform the stream transform.
340:            Dim encryptor As ICryptoTransform = .CreateEncryptor(.Key, .IV)

                ' Create the streams used for encryption.
350:            Using encrypting As New MemoryStream
360:                Using encStream As New CryptoStream(encrypting, encryptor, CryptoStreamMode.Write)
370:                    Using objTextStream As New StreamWriter(encStream, encoder)
                            'Write all data to the stream.
380:                        objTextStream.Write(plainText)
                        End Using
                        ' ToArray has to come after the writer's End Using. Disposing the
                        ' StreamWriter disposes the CryptoStream, which writes the final padded
                        ' block, and MemoryStream.ToArray still works after the stream is closed.
                        ' With UTF-8, "hello" (5 bytes plus the 3-byte preamble the writer emits)
                        ' encrypts to 16 bytes, and 16 bytes of text become 32.
                        Try
390:                        encryptedBytes = encrypting.ToArray
                        Catch ex As Exception
                            BasicFunc.WriteLog("error in clyCrypto.EncryptStringToBytes_AES:" & ex.StackTrace & vbNewLine & ex.Message, BasicFunc.logmode, Err.Number, Err.Erl)
                        End Try
                    End Using
                End Using

            End With
        End Using

        ' Return the encrypted bytes from the memory stream.
        Return encryptedBytes
    End Function
    '
    Public Shared Function DecryptStringFromBytes_Aes(ByVal cipherText() As Byte, ByVal Key() As Byte, Optional ByVal AESKeySize As Integer = 256) As String
        ' Mirrors EncryptStringToBytes_Aes with the same key adjustment, the same aesIV and the
        ' same codepg table, reading the text back through a StreamReader. Every decryption error,
        ' including a wrong key that breaks the padding check, is caught and logged, and the
        ' result is then an empty string. Null or empty ciphertext throws instead.
        BasicFunc.WriteLog("do clsCrypto.DecryptStringFromBytes_Aes: " & cipherText.ToString, 999)
        Dim kl As Int32 = 32
        ' In a single-line If, both statements after Then belong to the condition, so any size
        ' other than 256 gives kl = 16 and AES-128.
        If AESKeySize <> 256 Then kl = 16 : AESKeySize = 128

        Dim i As Integer = 0
        Dim nopwd As Int32 = 0
        Dim t() As Byte
        '
        Dim encoder As Encoding = Encoding.UTF8 '  default UTF8 
        Dim plainText As Char() = Nothing

        If Key.Length <> kl Then ' Key.Length must be 32 for AES-256 (256 bit) or 16 for AES-128 (128 bit)
            t = Key
            nopwd = t.Length
            If nopwd > kl Then nopwd = kl
            ' probably because aesKey was longer than needed
            ReDim Key(kl - 1)
            For i = 0 To nopwd - 1
                Key(i) = t(i)
            Next
            For i = nopwd To kl - 1
                Key(i) = CByte(i Mod 255 + 1)
            Next

        End If
        ' Check arguments. 
        If cipherText Is Nothing OrElse cipherText.Length <= 0 Then _
              Throw New ArgumentNullException("cipherText")
        If Key Is Nothing OrElse Key.Length <= 0 Then _
              Throw New ArgumentNullException("Key")
        '
        Dim plaintext__2 As String = Nothing
        Using aesAlg As New AesCryptoServiceProvider
            With aesAlg
                .KeySize = AESKeySize
                .Key = Key
                .IV = aesIV
                Select Case BasicFunc.codepg
                    Case CodePages.UTF7
                        encoder = System.Text.UTF7Encoding.UTF7
                    Case CodePages.UTF8
                        encoder = Encoding.UTF8
                    Case CodePages.Unicode
                        encoder = Encoding.Unicode
                    Case CodePages.iso_8859_1
                        encoder = Encoding.GetEncoding(28591)
                    Case CodePages.ANSI
                        encoder = Encoding.GetEncoding(1252)
                    Case CodePages.ASCII
                        encoder = Encoding.ASCII
                    Case CodePages.CP437
                        encoder = Encoding.GetEncoding(437)
                    Case CodePages.UTF32
                        encoder = Encoding.UTF32
                    Case CodePages._Default
                        encoder = Encoding.Default
                End Select
                '
                ' Create a decryptor to perform the stream transform.
                Try
                    Dim decryptor As ICryptoTransform = .CreateDecryptor(.Key, .IV)
                    '
                    ' Create the streams used for decryption.
                    Using decrypting As New MemoryStream(cipherText)
                        Using decStream As New CryptoStream(decrypting, decryptor, CryptoStreamMode.Read)
                            ' By default StreamReader detects a byte order mark at the start and
                            ' drops it, so a preamble written by the encrypting StreamWriter does
                            ' not appear in the result.
                            Using objTextStream As New StreamReader(decStream, encoder)
                                plaintext__2 = objTextStream.ReadToEnd
                            End Using
                        End Using
                    End Using
                Catch ex As Exception
                    ' One specific HResult is logged at level 100 with a wrong-key hint; all
                    ' others are logged at BasicFunc.logmode.
                    If ex.HResult = &H80131430 Then
                        BasicFunc.WriteLog("error in clsCrypto.DecryptStringFromBytes_AES (wrong key ?): " & ex.StackTrace & vbNewLine & ex.Message, 100)
                    Else
                        BasicFunc.WriteLog("error in clsCrypto.DecryptStringFromBytes_AES: " & ex.StackTrace & vbNewLine & ex.Message, BasicFunc.logmode)
                    End If
                End Try
            End With
        End Using
        Dim ret As String
        ' Turns a failed read into an empty string, so callers never receive Nothing.
        If IsNothing(plaintext__2) Then ' 04.07.2018
            ret = ""
        Else
            ret = plaintext__2
        End If
        Return ret

    End Function
    '
    Public Shared Function Txt2Byte(ByVal txt As String) As Byte()
        BasicFunc.WriteLog("do clsCrypto.Txt2Byte: " & Len(txt) & " chars", 999)
        ' Converts with BasicFunc's _Default code page. It is used for the CryptDeli bytes in
        ' EncryptAESFile and for the 3DES key and IV, so those bytes depend on that code page.
        Dim ret As Byte() = BasicFunc.TextString2ByteArray(txt, CodePages._Default)
        Return ret
    End Function
    '
    Public Shared Function Byte2Txt(ByVal B() As Byte) As String
        BasicFunc.WriteLog("do clsCrypto.Byte2Txt: " & B.ToString, 999)
        ' Works in the opposite direction of Txt2Byte with the same _Default code page; EncryptAES
        ' and TripleDESEncrypt rely on the pair matching.
        Dim ret As String = BasicFunc.ByteArray2TextString(B, , CodePages._Default)
        Return ret
    End Function
#End Region
    '
#Region "Hash algorithms CRC16 SHA..."
    ''' <summary>
    ''' Performs one CRC step over a single byte, least significant bit first. The low bit of crc is
    ''' XORed with data bit c, crc shifts right by one, and when that XOR was 1 the reflected CCITT
    ''' polynomial 0x8408 is XORed in. Eight iterations consume the byte.
    ''' </summary>
    Private Function CRC16(ByVal crc As Int32, ByVal d As Byte) As Int32
        Dim c As Byte = 0
        Dim i As Int32
        Do
            i = CInt((crc And 1) Xor IIf((d And 2 ^ c) <> 0, 1, 0))
            crc = CInt((crc And &HFFFFL) \ 2)
            If i <> 0 Then crc = crc Xor &H8408

            c = CByte(c + 1)
        Loop While c <= 7
        Return crc
    End Function
    ''' <summary>
    ''' Runs CRC16 over each character of buf in order, starting from 0x8408, with no final XOR.
    ''' </summary>
    Function createCRC16(ByVal buf As String) As String

        Dim crc As Int32 = &H8408 'crc with x = 0
        Dim i As Int32
        For i = 1 To Len(buf)
            crc = CRC16(crc, CByte(Asc(Mid(buf, i, 1))))
        Next
        ' Returns the CRC as two characters, high byte first, so a CRC of 0x1234 gives Chr(0x12) &
        ' Chr(0x34). Each input character's Asc code goes through CByte, so a character with a
        ' code above 255 throws OverflowException.
        Return CStr(Chr(crc \ 256 And 255)) & CStr(Chr(crc And 255))
    End Function

    Function createRIPEMD160(ByVal key() As Byte) As Byte()
        BasicFunc.WriteLog("do clsCrypto.CreateRIPEMD160hash: " & key.ToString, 999)
        Dim hashValue() As Byte
        Dim hash As System.Security.Cryptography.RIPEMD160 = System.Security.Cryptography.RIPEMD160.Create()
        hashValue = hash.ComputeHash(key)
        Return hashValue
    End Function
    ''' <summary>
    ''' Returns the 32-byte SHA-256 digest; RSASignXMLFile and IsXMLSigned build their line chains
    ''' with it.
    ''' </summary>
    Shared Function CreateSHA256Hash(ByVal Key() As Byte) As Byte()
        BasicFunc.WriteLog("do clsCrypto.CreateSHA256hash: " & Key.ToString, 999)
        Dim hashValue() As Byte
        Dim hash As System.Security.Cryptography.SHA256 = System.Security.Cryptography.SHA256.Create()
        hashValue = hash.ComputeHash(Key)
        Return hashValue
    End Function
    Function CreateSHA1Hash(ByVal Key() As Byte) As Byte()
        ' creates an unsecure 160 bit hash
        BasicFunc.WriteLog("do clsCrypto.CreateSHA1Hash: " & Key.ToString, 999)
        Dim objSHA1CSP As New SHA1CryptoServiceProvider

        objSHA1CSP.Initialize()
        ' ComputeHash also stores its result in the Hash property, which is what the method
        ' returns as a 20-byte SHA-1 digest.
        objSHA1CSP.ComputeHash(Key)

        Return objSHA1CSP.Hash
    End Function
    ' 
    Shared Function CreateSHA512Hash(ByVal Key() As Byte) As Byte()
        ' Returns the 64-byte SHA-512 digest, read from the Hash property after ComputeHash as in
        ' CreateSHA1Hash; crtFileHash uses it.
        BasicFunc.WriteLog("do clsCrypto.CreateSHA512Hash: " & Key.ToString, 999)
        Dim objSHA512CSP As New SHA512CryptoServiceProvider

        objSHA512CSP.Initialize()
        objSHA512CSP.ComputeHash(Key)

        Return objSHA512CSP.Hash
    End Function
    '
    Shared Function CreateSHA384Hash(ByVal Key() As Byte) As Byte()
        BasicFunc.WriteLog("do clsCrypto.CreateSHA384Hash: " & Key.ToString, 999)
        Dim objSHA384CSP As New SHA384CryptoServiceProvider

        objSHA384CSP.Initialize()
        objSHA384CSP.ComputeHash(Key)

        Return objSHA384CSP.Hash
    End Function
    '
    Public Shared Function HashAFile(ByVal Fina As String, ByVal hashlength As HashLen) As String
        ' Reads the whole file into memory and hashes it with the chosen SHA-2 variant.
        Dim b() As Byte = BasicFunc.GetFileBinary(Fina)
        Dim hsh As String = ""
        ' The digest becomes text through BasicFunc.ByteArray2TextString with UTF8 rather than
        ' hex, so results differ in form from crtFileHash. A HashLen value outside the three
        ' members leaves the result empty.
        Select Case hashlength
            Case HashLen.b256
                Dim bhash() As Byte = clsCrypto.CreateSHA256Hash(b)
                hsh = BasicFunc.ByteArray2TextString(bhash, , CodePages.UTF8)
            Case HashLen.b384
                Dim bhash() As Byte = clsCrypto.CreateSHA384Hash(b)
                hsh = BasicFunc.ByteArray2TextString(bhash, , CodePages.UTF8)
            Case HashLen.b512
                Dim bhash() As Byte = clsCrypto.CreateSHA512Hash(b)
                hsh = BasicFunc.ByteArray2TextString(bhash, , CodePages.UTF8)
        End Select
        b = Nothing
        Return hsh
    End Function

    ''' <summary>
    ''' Encrypts the ASCII bytes of original with RC2 under Key and returns the ciphertext;
    ''' characters outside ASCII become '?'. The IV is the random one a new RC2CryptoServiceProvider
    ''' generates, and it is not part of the result. Key must be a legal RC2 size of 5 to 16 bytes,
    ''' or CreateEncryptor throws to the caller.
    ''' </summary>
    Function EncryptRC2(ByVal Key() As Byte, ByVal original As String) As Byte()
        BasicFunc.WriteLog("do clsCrypto.EncryptRC2: " & Len(original) & " chars", 999)
        Dim wholeString As String

        ' RC2 Object to encrypt the data. 
        Dim rc2Alg As New System.Security.Cryptography.RC2CryptoServiceProvider

        ' Create an encryptor using the RC2 IV.
        Dim encryptor As ICryptoTransform
        ' This local aesIV hides the shared field of the same name; only the RC2 IV is used here.
        Dim aesIV() As Byte = rc2Alg.IV
        encryptor = rc2Alg.CreateEncryptor(Key, aesIV)
        Dim decryptor As ICryptoTransform

        ' Encrypt the data. 
        Dim csEncrypt As CryptoStream
        Dim msDecrypt As IO.MemoryStream
        '
        Dim csDecrypt As CryptoStream
        Dim fromEncrypt() As Byte

        Dim msEncrypt As New IO.MemoryStream
        csEncrypt = New CryptoStream(msEncrypt, _
            encryptor, CryptoStreamMode.Write)
        Dim toEncrypt() As Byte

        ' Convert the data to a byte array. 
        toEncrypt = System.Text.Encoding.ASCII.GetBytes(original)

        ' Write all the data to the stream. 
        csEncrypt.Write(toEncrypt, 0, toEncrypt.Length)
        csEncrypt.FlushFinalBlock()

        ' Get the encrypted array of bytes. 
        fromEncrypt = msEncrypt.ToArray()

        ' Next: Decrypt the data.
        decryptor = rc2Alg.CreateDecryptor(Key, aesIV)

        ' Create an new stream with the encrypted bytes. 
        msDecrypt = New IO.MemoryStream(fromEncrypt)

        ' Create a decoding stream. 
        csDecrypt = New CryptoStream(msDecrypt, _
         decryptor, CryptoStreamMode.Read)

        ' Decrypt the data------copy all bytes out of the decoding stream.
        Dim decrypted(toEncrypt.Length) As Byte
        csDecrypt.Read(decrypted, 0, toEncrypt.Length)
        ' Convert the bytes back into a string.
        wholeString = System.Text.Encoding.ASCII.GetString(decrypted)
        Return fromEncrypt
    End Function
    '
    Shared Function CreateMD5Hash(ByVal Key() As Byte) As Byte()
        ' Returns the 16-byte MD5 digest, read from the Hash property after ComputeHash.
        BasicFunc.WriteLog("do clsCrypto.CreateMD5Hash: " & Key.ToString, 999)

        Dim objMd5CSP As New MD5CryptoServiceProvider
        objMd5CSP.Initialize()
        objMd5CSP.ComputeHash(Key)
        Return objMd5CSP.Hash
    End Function
    '-------3des  works  18.10.2016
    Function TripleDESEncrypt(ByVal Text As String, _
    ByVal Key As String, Optional ByVal ToBase64String As Boolean = False) As String
        ' Encrypts UTF-8 text with 3DES. The key text is cut or extended to exactly 24 characters
        ' and turned into bytes with Txt2Byte. That gives the 24 bytes 3DES needs only when the
        ' _Default code page maps each of those characters to one byte. The result is Base64 or a
        ' Byte2Txt string, and TripleDESDecrypt must be told the same choice.
        BasicFunc.WriteLog("do clsCrypto.TripeDESEncrypt: " & Len(Text) & " chars", 999)
        Dim kl As Integer
        Dim tDES As TripleDESCryptoServiceProvider = _
        New TripleDESCryptoServiceProvider
        Dim UTF8 As System.Text.UTF8Encoding = New System.Text.UTF8Encoding()
        ' Extension appends Chr(position + 32) for each missing position. Key "abc" gets Chr(36)
        ' to Chr(56) and becomes "abc$%&'()*+,-./012345678"; TripleDESDecrypt pads identically.
        If Len(Key) > 24 Then Key = BasicFunc.Left_(Key, 24)
        If Len(Key) < 24 Then
            For kl = Len(Key) + 1 To 24
                Key = Key + Chr(kl + 32)
            Next kl
        End If
        Dim kyBytes() As Byte = Txt2Byte(Key)
        Dim ivBytes() As Byte = Txt2Byte("12345678")
        tDES.IV = ivBytes
        Dim inputBytes() As Byte = UTF8.GetBytes(Text)
        Dim outputBytes() As Byte = _
        Transform(inputBytes, tDES.CreateEncryptor(kyBytes, ivBytes))
        If ToBase64String = True Then
            Return System.Convert.ToBase64String(outputBytes)
        End If
        Return Byte2Txt(outputBytes)
    End Function

    Function TripleDESDecrypt(ByVal Text As String, ByVal Key As String, Optional ByVal FromBase64String As Boolean = False) As String
        ' Reverses TripleDESEncrypt with the same key extension and IV, and FromBase64String must
        ' match the encrypting call's ToBase64String. Any error is logged and yields an empty
        ' string.
        BasicFunc.WriteLog("do clsCrypto.TripleDESDecrypt: " & Text, 999)
        Dim ret As String = ""
        Try
            Dim kl As Integer
            If Len(Key) > 24 Then Key = BasicFunc.Left_(Key, 24)
            If Len(Key) < 24 Then
                For kl = Len(Key) + 1 To 24
                    Key = Key & Chr(kl + 32)
                Next kl
            End If
            Dim tDES As TripleDESCryptoServiceProvider = New TripleDESCryptoServiceProvider
            Dim UTF8 As System.Text.UTF8Encoding = New System.Text.UTF8Encoding
            Dim kyBytes() As Byte = Txt2Byte(Key)
            Dim ivBytes() As Byte = Txt2Byte("12345678")
            Dim inputBytes() As Byte
            If FromBase64String = True Then
                inputBytes = System.Convert.FromBase64String(Text)
            Else
                inputBytes = Txt2Byte(Text)
            End If

            Dim outputBytes() As Byte = _
            Transform(inputBytes, _
            tDES.CreateDecryptor(kyBytes, ivBytes))
            ret = UTF8.GetString(outputBytes)
        Catch ex As Exception
            BasicFunc.WriteLog("error in clsCrypto.TripleDESDecrypt:" & ex.StackTrace & vbNewLine & ex.Message, BasicFunc.logmode)
        End Try
        Return ret
    End Function
    '
    Private Function Transform(ByVal input() As Byte, _
    ByVal CryptoTransform As ICryptoTransform) As Byte()
        ' Pushes input through the transform into a memory stream, where FlushFinalBlock adds or
        ' strips padding: with 3DES's 8-byte block, 10 plaintext bytes encrypt to 16. The stream
        ' is then rewound and copied into an array of its exact length. On error the result is
        ' Nothing, and both streams are closed in every case.
        BasicFunc.WriteLog("do clsCrypto.Transform: " & input.ToString, 999)
        ' create the necessary streams
        Dim ret() As Byte = Nothing
        Dim memStream As New MemoryStream
        Dim crpStream As New CryptoStream(memStream, _
          CryptoTransform, CryptoStreamMode.Write)
        ' transform the bytes as requested
        Try
            crpStream.Write(input, 0, input.Length)
            crpStream.FlushFinalBlock()
            ' Read the memory stream and
            ' convert it back into byte array
            memStream.Position = 0
            Dim result(CInt(memStream.Length - 1)) As Byte
            memStream.Read(result, 0, result.Length)
            ' return the result!
            ret = result
        Catch ex As Exception
            BasicFunc.WriteLog("error in clsCrypto.Transform: " & ex.StackTrace & vbNewLine & ex.Message, BasicFunc.logmode, Err.Number)
        Finally
            ' close the streams
            memStream.Close()
            crpStream.Close()
        End Try
        Return ret
    End Function
    '
    Public Function GetSignalStrength() As Double
        ' Reads the received signal strength of active wireless adapters through WMI in root\WMI.
        ' Each of the two blocks catches and logs its own errors, so a failed first query does not
        ' stop the second.
        BasicFunc.WriteLog("do clsCrypto.GetSignalStrength: ", 999)
        Try
            Dim query As String = "SELECT * FROM MSNDis_80211_BSSIList WHERE Active= 'True'"
            Dim wmiQuerys As System.Management.ManagementObjectSearcher = New System.Management.ManagementObjectSearcher("root/WMI", query)
            Dim queryCollection As System.Management.ManagementObjectCollection = wmiQuerys.Get()
            Dim m As System.Management.ManagementObjectCollection.ManagementObjectEnumerator = queryCollection.GetEnumerator()
            m.MoveNext()
            ' Get the Ndis80211BSSIList
            Dim BSSIListarr() As System.Management.ManagementBaseObject = CType(m.Current.Properties("Ndis80211BSSIList").Value, System.Management.ManagementBaseObject())
            Dim ssid() As Char
            For Each mObject As System.Management.ManagementBaseObject In BSSIListarr
                ' Get the Ndis80211Ssid
                ssid = System.Text.Encoding.ASCII.GetChars(CType(mObject("Ndis80211Ssid"), Byte()))
            Next
        Catch ex As Exception
            BasicFunc.WriteLog("error in clsCrypto.GetSignalStrength: " & ex.StackTrace & vbNewLine & ex.Message, BasicFunc.logmode, Err.Number)
        End Try
        Dim Strength As Double
        Try
            Dim QueryOptions As System.Management.ConnectionOptions = New System.Management.ConnectionOptions
            Dim ManagementScope As System.Management.ManagementScope = New System.Management.ManagementScope("root\wmi")
            Dim ObjectQuery As System.Management.ObjectQuery = New System.Management.ObjectQuery("SELECT * FROM MSNdis_80211_ReceivedSignalStrength Where active=true")
            Dim ManagementObjectSearcher As System.Management.ManagementObjectSearcher = New System.Management.ManagementObjectSearcher(ManagementScope, ObjectQuery)
            Dim ManagementObjectCollection As System.Management.ManagementObjectCollection = ManagementObjectSearcher.Get()
            Dim ManagementObject As System.Management.ManagementObject
            Strength = 0
            ' With several active adapters the last one's value wins; with none, or on error, the
            ' result stays 0.
            For Each ManagementObject In ManagementObjectSearcher.Get
                Strength = Convert.ToDouble(ManagementObject("Ndis80211ReceivedSignalStrength"))
            Next

        Catch ex As Exception
            BasicFunc.WriteLog("error in clsCrypto.GetSignalStrength: " & ex.StackTrace & vbNewLine & ex.Message, BasicFunc.logmode, Err.Number)
        End Try

        Return Convert.ToDouble(Strength)

    End Function
    '
    Public Shared Function SaltPwd(ByVal pwd() As Byte, ByVal pwdLaenge As Int32) As Byte()
        ' Returns exactly pwdLaenge bytes. The bytes of pwd are copied up to that length, then
        ' positions from pwd.Length up to 31 (and below pwdLaenge) get their own index, and any
        ' further positions stay 0. For a 20-byte pwd and pwdLaenge 32, positions 20 to 31 get 20
        ' to 31; with pwdLaenge 40, positions 32 to 39 stay 0. A pwd of 32 or more bytes is only
        ' truncated.
        Dim ret(pwdLaenge - 1) As Byte
        Dim c As Int32 = 0
        For c = 0 To Math.Min(pwd.Length, pwdLaenge) - 1
            ret(c) = pwd(c)
        Next c
        ' fill up to 31, within the requested length
        For c = pwd.Length To Math.Min(31, pwdLaenge - 1)
            ret(c) = CType(c, Byte)
        Next c
        Return ret
    End Function
    '
    Public Function PassQuality(ByVal Pwd As String) As Integer
        ' Scores a password from 0 to 100: fewer than 3 characters gives 0 and a string made of
        ' one repeated block gives 10. Otherwise it starts at 4 points per character and
        ' multiplies by 1.5 for mixed case, again for a digit alongside any letter, and again for
        ' any other character. Because maxquality is an Int32, each product is rounded back to an
        ' integer. Example "Abc1": 16, then 24, then 36.
        PassQuality = 0
        Dim cnt As Integer
        Dim lBig As Boolean
        Dim lSmall As Boolean
        Dim lBlazzSame As Boolean
        Dim l As Int32
        l = Len(Pwd)
        Dim maxquality As Int32 = l * 4
        ' no repeated blocks
        If Len(Pwd) < 3 Then Exit Function
        ' For each block length cnt up to half the length, compares the first cnt characters with
        ' each later slice of that length. If every slice matches, the password is one block
        ' repeated: "abab" matches at cnt 2 and "aaa" at cnt 1, both scoring 10. "ababa" does not,
        ' since its final slice "a" differs from "ab".
        For cnt = 1 To Int(Len(Pwd) / 2)
            lBlazzSame = False
            For pos = cnt + 1 To Len(Pwd) Step cnt
                If Mid(Pwd, 1, cnt) <> Mid(Pwd, pos, cnt) Then
                    lBlazzSame = True
                    Exit For
                End If
            Next pos
            If lBlazzSame = False Then Exit For
        Next cnt
        If lBlazzSame = False Then Return 10


        For cnt = 1 To Len(Pwd)
            If Asc(Mid(Pwd, cnt, 1)) > 64 And Asc(Mid(Pwd, cnt, 1)) < 91 Then lBig = True
            If Asc(Mid(Pwd, cnt, 1)) > 96 And Asc(Mid(Pwd, cnt, 1)) < 123 Then lSmall = True
        Next cnt
        '
        If lBig And lSmall Then
            maxquality *= 1.5
        End If

        For cnt = 1 To Len(Pwd)
            If Asc(Mid(Pwd, cnt, 1)) > 47 And Asc(Mid(Pwd, cnt, 1)) < 58 Then
                If lBig Or lSmall Then
                    maxquality *= 1.5
                End If
                Exit For
            End If
        Next cnt
        For cnt = 1 To Len(Pwd)
            ' Counts as another character anything below '0', above 'z', or between '9' and 'A'.
            ' The codes 91 to 96 between 'Z' and 'a' fall into none of the classes.
            If Asc(Mid(Pwd, cnt, 1)) < 48 Or Asc(Mid(Pwd, cnt, 1)) > 122 Or (Asc(Mid(Pwd, cnt, 1)) > 57 And Asc(Mid(Pwd, cnt, 1)) < 65) Then
                maxquality *= 1.5
                Exit For
            End If
        Next cnt
        ' Caps the score: a 9-character password with all three bonuses goes 36, 54, 81, 122 and
        ' is limited to 100.
        If maxquality > 100 Then maxquality = 100
        PassQuality = Int(maxquality)
    End Function
    '
    Public Shared Sub ColorProgressbar(ByVal pb As ProgressBar, ByVal col As ProgressBarColor, ByVal Value As Integer, Optional Min As Int32 = 0, Optional Max As Int32 = 0)
        ' Sets a ProgressBar's color and value. With On Error GoTo L0 and Resume Next, any failing
        ' statement is logged with its label through Err.Erl and execution continues with the next
        ' statement.
        On Error GoTo L0
10:     Dim pbval As Object = pb.Value
        ' Min and Max of 0 keep the bar's current bounds. Later the bar is moved through Value - 1
        ' to Value, and on a decrease first through 1 and its old value minus 1. A step below
        ' Minimum raises an error that the handler logs before carrying on.
        pb.MarqueeAnimationSpeed = 0
20:     If Min = 0 Then Min = pb.Minimum
30:     If Max = 0 Then Max = pb.Maximum
40:     If Min <> pb.Minimum Then pb.Minimum = Min
50:     If Max <> pb.Maximum Then pb.Maximum = Max
        ' Plain colors pass through unchanged; the gradient is resolved to one of them before the
        ' member name goes to Color.FromName.
        Select Case col
            Case ProgressBarColor.Green, ProgressBarColor.Red, ProgressBarColor.Yellow
60:
            ' Thirds of the span Max - Min are compared with Value directly, without subtracting
            ' Min. For Min 0 and Max 90: below 30 is green, 30 to 59 yellow, and 60 and above red.
            Case ProgressBarColor.GradientGreenYellowRed
100:            If Value < (Max - Min) / 3 Then
110:                col = ProgressBarColor.Green
120:            ElseIf Value >= (Max - Min) / 3 And Value < (Max - Min) * 2 / 3 Then
130:                col = ProgressBarColor.Yellow
                Else
140:                col = ProgressBarColor.Red
                End If
        End Select
400:    pb.ForeColor = Color.FromName(col.ToString)
410:    pb.Refresh()
420:    If Value < pb.Value Then
430:        pb.Value = 1
440:        pb.Value = pbval - 1
450:        pb.Refresh()
460:        pb.Value = pbval
        End If
600:    pb.ForeColor = Color.FromName(col.ToString)
605:    System.Windows.Forms.Application.DoEvents()
610:    If Value <> pb.Value Then
620:        pb.Value = Value - 1
630:        pb.Value = Value
        End If


        Exit Sub
L0:     BasicFunc.WriteLog("clsCrypto.ColorProgressbar: " & Err.Description, BasicFunc.logmode, Err.Number, Err.Erl)
        Resume Next
    End Sub
    '
    Public Shared Function GenRandomInt(ByVal inMin As Long, ByVal inMax As Long) As Long
        ' Returns a random whole number between the two bounds, both included, and swaps reversed
        ' bounds first. The Static Random is created on the first call and shared by all later
        ' calls.
        Static GenRND As New Random
        If inMin > inMax Then
            Dim _x As Object = inMin
            inMin = inMax
            inMax = CLng(_x)
        End If

        ' Test for inMax = Long.MaxValue and for inMin = Long.MinValue
        If inMax < Long.MaxValue Then
            ' Within Int32 range Random.Next is used with an exclusive upper bound of inMax + 1,
            ' so (1, 6) calls Next(1, 7) for 1 to 6. The check inMax < Integer.MaxValue keeps
            ' inMax + 1 representable.
            If inMin >= Integer.MinValue AndAlso inMax < Integer.MaxValue Then
                Return GenRND.Next(CInt(inMin), CInt(inMax + 1))
            End If
            Return RandomLongInRange(GenRND, inMin, inMax)
        ElseIf inMin > Long.MinValue Then
            Return GenRND.Next(CInt(inMin - 1), CInt(inMax)) + 1
        Else
            ' inMin = Long.MinValue, inMax = Long.MaxValue

            ' First, get random bytes within buffer
            Dim buffer(3) As Byte
            GenRND.NextBytes(buffer)

            ' Second, get positive or negative Integer
            Return BitConverter.ToInt32(buffer, 0)
        End If
    End Function
    '
    Private Shared Function RandomLongInRange(ByVal rnd As Random, ByVal inMin As Long, ByVal inMax As Long) As Long
        ' Maps eight random bytes, read as a UInt64, onto the range by remainder and adds inMin.
        ' Decimal holds both the unsigned value and a range up to 2^64 without overflow. For -5 to
        ' 5 the range is 11, so the remainder is 0 to 10 and the result -5 to 5.
        Dim buffer(7) As Byte
        rnd.NextBytes(buffer)
        Dim range As Decimal = CDec(inMax) - CDec(inMin) + 1D
        Return CLng(CDec(inMin) + Decimal.Remainder(CDec(BitConverter.ToUInt64(buffer, 0)), range))
    End Function
    '
    Public Shared Function GenRandomBig(ByVal lCryptLength As Long) As String
        ' Builds a string of lCryptLength random decimal digits. lCryptLength + 1 non-zero random
        ' bytes become one large number, its decimal form is taken, and a substring of the
        ' requested length is cut from it.
        Dim lCnt As Integer = 0 : Dim bytes() As Byte : Dim bOutput As System.Numerics.BigInteger : Dim hexStr As String : Dim decStr As String
        Dim lStart As Integer
        decStr = ""
        hexStr = ""
        ReDim bytes(CType(lCryptLength, Integer))
        ' GetNonZeroBytes comes from a cryptographic random generator and yields no 0 bytes, so
        ' every byte adds at least one hex digit.
        Dim loRNG = Security.Cryptography.RandomNumberGenerator.Create() : loRNG.GetNonZeroBytes(bytes)
        For lCnt = 0 To UBound(bytes)
            ' Each byte is prepended, so the last byte ends up most significant. Hex gives no
            ' leading zero, so bytes below 16 add a single digit.
            hexStr = Hex(bytes(lCnt)) & hexStr
        Next
        ' With NumberStyles.HexNumber, a leading digit of 8 or above is read as a negative two's
        ' complement value, which the next line makes positive.
        bOutput = BigInteger.Parse(hexStr, Globalization.NumberStyles.HexNumber)

        If bOutput < 0 Then bOutput *= -1

        decStr = bOutput.ToString
        ' A longer decimal string is cut at a start chosen with VBMath.Rnd, and since Mid counts
        ' from 1, a start of 0 becomes 1. With lCryptLength 4 there are 5 bytes, up to 10 hex
        ' digits and at most 13 decimal digits, of which 4 are returned.
        If decStr.Length > lCryptLength Then
            Do
                lStart = CType(Int(VBMath.Rnd() * (decStr.Length - lCryptLength)), Int32)
                If lStart = 0 Then lStart = 1
            Loop Until lStart + lCryptLength <= decStr.Length
            decStr = Mid(decStr, lStart, CType(lCryptLength, Int32))
        End If
        Return decStr
    End Function

#End Region
End Class
