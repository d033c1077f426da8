Imports System.Xml
Imports Misario.Utility.Crypto

Public Class CryptoTests

    <Fact>
    Public Sub DPDatRoundTripsThroughTheEncryptedFile()
        Dim sFile As String = Path.GetTempFileName
        Try
            Dim dp As New DPDat(sFile)
            dp.CustomerID = "C-1001"
            dp.User = "sa"
            dp.Password = "pä$$"
            dp.ConcurrentUsers = 5
            Assert.True(dp.Encrypt())
            Assert.DoesNotContain("C-1001", File.ReadAllText(sFile))

            Dim dp2 As New DPDat(sFile)
            dp2.Decrypt()
            Assert.Equal("C-1001", dp2.CustomerID)
            Assert.Equal("pä$$", dp2.Password)
            Assert.Equal(5, dp2.ConcurrentUsers)
            Assert.Equal("", dp2.HTTPUser)
        Finally
            File.Delete(sFile)
        End Try
    End Sub

    <Fact>
    Public Sub HashesOfTheSamePasswordMatch()
        Dim sHash As String = CryptoHelpers.CreateHashString("secret")
        Assert.Equal(20, Convert.FromBase64String(sHash).Length)
        Assert.True(CryptoHelpers.HashesMatch(sHash, CryptoHelpers.CreateHashString("secret")))
        Assert.False(CryptoHelpers.HashesMatch(sHash, CryptoHelpers.CreateHashString("Secret")))
        Assert.NotEqual(sHash, CryptoHelpers.CreateHashString("app-salt", "secret"))
    End Sub

    <Fact>
    Public Sub SignedXmlVerifiesAndATamperedFileFails()
        Dim pub As PublicKey = Nothing, priv As PrivateKey = Nothing
        Call New Asymmetric().GenerateNewKeyset(pub, priv)
        ' The keys travel as XML, as DP.DAT keeps them.
        pub = New PublicKey(pub.ToXml)
        priv = New PrivateKey(priv.ToXml)

        Dim doc As New XmlDocument
        doc.LoadXml("<Cache><Item Expires=""2030-01-01T00:00:00+00:00"">data</Item></Cache>")
        Dim ds As New DigitalSignature
        ds.Sign(priv, doc)
        Dim sFile As String = Path.GetTempFileName
        Try
            doc.Save(sFile)
            Dim loaded As New XmlDocument
            loaded.Load(sFile)
            Assert.True(ds.Verify(pub, loaded))

            File.WriteAllText(sFile, File.ReadAllText(sFile).Replace(">data<", ">date<"))
            loaded.Load(sFile)
            Assert.False(ds.Verify(pub, loaded))

            Dim unsigned As New XmlDocument
            unsigned.LoadXml("<Cache/>")
            Assert.False(ds.Verify(pub, unsigned))

            ' The same, signing the XML as a string.
            Dim signed As New XmlDocument
            signed.LoadXml(ds.Sign(priv, "<Cache><Item>data</Item></Cache>"))
            Assert.True(ds.Verify(pub, signed))
            signed.LoadXml(signed.OuterXml.Replace(">data<", ">date<"))
            Assert.False(ds.Verify(pub, signed))
        Finally
            File.Delete(sFile)
        End Try
    End Sub
End Class
