' Checks a license file by decrypting its encrypted XML with an RSA private key registered under
' the key name "ALP", then verifying its XML signature against the embedded public key. Last, it
' compares the license fields with the local settings file and the machine. checkLicense is the
' entry point: it calls getLicense, which runs decrypt and then checkSignature, and only a
' document whose signature verifies reaches validateData. Every failure ends in logInvalidLicense,
' which writes a debug entry through Logger and returns False.
Imports System.Security.Cryptography
Imports System.Security.Cryptography.Xml
Imports System.Xml
Public Class LicenseValidator
    ''' <summary>
    ''' Decrypts a copy built from OuterXml, so the caller's document stays encrypted.
    ''' DecryptDocument resolves the key through the name mapping added just before it.
    ''' </summary>
    Private Function decrypt(ByVal docToDecrupt As XmlDocument, ByVal key As RSA, ByVal keyInfo As String) As XmlDocument
        If IsNothing(docToDecrupt) Or IsNothing(key) Or IsNothing(keyInfo) Then Throw New ArgumentException("Invalid arguments")
        Dim encryptedXMLDoc As New XmlDocument
        encryptedXMLDoc.LoadXml(docToDecrupt.OuterXml)
        Dim EXml As New EncryptedXml(encryptedXMLDoc)
        EXml.AddKeyNameMapping(keyInfo, key)
        EXml.DecryptDocument()
        Return encryptedXMLDoc
    End Function
    Public Function getLicense(ByVal encrLicense As XmlDocument) As XmlDocument
        Dim decrCheck As New XmlDocument
        decrCheck = decrypt(encrLicense)
        ' A failed signature yields Nothing, which checkLicense treats as an invalid license.
        If checkSignature(decrCheck) Then
            Return decrCheck
        Else
            Return Nothing
        End If
    End Function
    Private Function decrypt(ByVal docToDecrypt) As XmlDocument
        Dim decripter As New RSACryptoServiceProvider
        decripter.FromXmlString(getPrivateKey)
        Return decrypt(docToDecrypt, decripter, "ALP")
    End Function
    Private Function checkSignature(ByVal signedDocToCheck As XmlDocument, ByVal key As RSA) As Boolean
        If IsNothing(signedDocToCheck) Or IsNothing(key) Then Throw New ArgumentException("Invalid arguments")
        Dim sxml As New SignedXml(signedDocToCheck)
        ' Uses the first element named Signature. If there is none, LoadXml receives Nothing and
        ' throws, which checkLicense catches.
        sxml.LoadXml(signedDocToCheck.GetElementsByTagName("Signature")(0))
        Return sxml.CheckSignature(key)
    End Function
    Private Function checkSignature(ByVal signedDocToCheck As XmlDocument) As Boolean
        Dim decripter As New RSACryptoServiceProvider
        decripter.FromXmlString(getPublicKey)
        Return checkSignature(signedDocToCheck, decripter)
    End Function
    Private Function getPrivateKey() As String
        Return "YOUR_PRIVATE_KEY_XML"
    End Function
    Private Function getPublicKey() As String
        Return "<RSAKeyValue><Modulus>ja1WF0aNFZPQdthB4PGbD0YvVtEVYFfAOIm2dUR7jPb6kPwMNQOUaCFJm221+mAKZOLDMIW5rNAHH3FWo3EYedCszvmEsyODs0LfKezZ5V7KNlff9WBca/MYY48++wmwVEe6EaZHch0/CHiyJVhuAXbM/z3kKIF+RSFJ0QICV0c=</Modulus><Exponent>AQAB</Exponent></RSAKeyValue>"
    End Function
    Public Function checkLicense(ByVal filePath As String) As Boolean
        Dim licensedoc As New XmlDocument
        Dim validator As New LicenseValidator

        Try

            licensedoc.Load(filePath)
            licensedoc = validator.getLicense(licensedoc)
            If Not IsNothing(licensedoc) Then
                If Not validateData(licensedoc) Then Return logInvalidLicense()
                Return True
            Else
                Return logInvalidLicense()
            End If

        Catch ex As Exception
            ' This also covers a missing file, a failed decryption, and a license or settings
            ' element that validateData cannot find.
            Return logInvalidLicense()
        End Try
    End Function
    Private Function logInvalidLicense() As Boolean

        Logger.log(New AccessViolationException("Invalid License"), "debug")
        Return False

    End Function
    Public Function checkLicense() As Boolean

        Return checkLicense(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) + "\ALP\license\license.alpl")

    End Function
    ''' <summary>
    ''' Company name and email must match the settings file, and the version must be one of three
    ''' fixed strings. Any missing element makes the (0) lookup Nothing, so InnerText throws.
    ''' </summary>
    Private Function validateData(license As XmlDocument) As Boolean
        Dim doc As New XmlDocument()
        Dim company As String = license.GetElementsByTagName("Companyname")(0).InnerText
        Dim email As String = license.GetElementsByTagName("Email")(0).InnerText
        Dim version As String = license.GetElementsByTagName("Version")(0).InnerText
        Dim computer As String = license.GetElementsByTagName("Computer")(0).InnerText

        Dim elem As XmlElement
        doc.Load(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) + "\ALP\settings\Settings.xml")
        elem = doc.GetElementsByTagName("License")(0)
        If Not (doc.GetElementsByTagName("Companyname")(0).InnerText.Equals(company)) Then Return False
        If Not (doc.GetElementsByTagName("Email")(0).InnerText.Equals(email)) Then Return False
        If Not (version.Equals("256160813") Or version.Equals("903785446") Or version.Equals("165428918")) Then Return False
        If Not computer.Equals(Environment.MachineName) Then
            ' A Computer value equal to the user's domain name passes on any machine in that
            ' domain.
            If computer.Equals(Environment.UserDomainName) Then Return True
            Return False
        End If
        Return True
    End Function
End Class
