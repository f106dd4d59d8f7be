Imports Xunit

''' <summary>
''' Tests for the add-in's helper classes. They are called directly, without a host application or a
''' server, because this class does not inherit AddinTest.
''' </summary>
Public Class ClassTests

    <Fact>
    Public Sub TopicContentExposesTheValuesOfItsJson()
        Dim topic As New TopicContent
        ' The JSON object has five top-level keys, one of them an array. setDetails parses the
        ' object and fills the properties checked below.
        topic.setDetails("{""userList"":[""ann"",""bob""],""redirect"":""home"",""result"":""success"",""errorlist"":""none"",""status"":3}")
        ' userList holds untyped items. Each item is cast to Object and converted to String so the
        ' sequence can be compared with the expected string array.
        Assert.Equal({"ann", "bob"}, topic.userList.Cast(Of Object).Select(Function(u) CStr(u)))
        Assert.Equal("home", topic.redirect)
        Assert.Equal("success", topic.result)
        Assert.Equal("none", topic.errorlist)
        Assert.Equal(3, topic.status)
        ' Here countdetails matches the five keys of the object given last.
        Assert.Equal(5, topic.countdetails)
        ' Two values count as one.
        topic.setDetails("{""result"":""failure"",""status"":0}")
        Assert.Equal(1, topic.countdetails)
    End Sub

    <Fact>
    Public Sub IframeInjectorGivesBackTheRawBlock()
        Dim injector As New ogriframeinjector
        injector.parseraw("<iframe src=""x""></iframe>")
        ' getTopic returns the text given to parseraw, byte for byte.
        Assert.Equal("<iframe src=""x""></iframe>", injector.getTopic)
    End Sub

    <Fact>
    Public Sub DecryptReversesEncrypt()
        Dim e As New Encryption
        ' Decrypt must get the same passphrase, salt, hash name, iteration count, vector string
        ' and key size as Encrypt. The non-ASCII "ä" checks that the text survives the round trip
        ' intact.
        Dim cipher = e.Encrypt("pässword 1", "phrase", "salt value", "SHA1", 2, "@1B2c3D4e5F6g7H8", 256)
        Assert.NotEqual("pässword 1", cipher)
        Assert.Equal("pässword 1", e.Decrypt(cipher, "phrase", "salt value", "SHA1", 2, "@1B2c3D4e5F6g7H8", 256))
    End Sub

    <Fact>
    Public Sub SimpleEncryptShiftsCharactersBelow128UpAndAbove128DownBy100()
        Dim e As New Encryption
        ' Worked through: "E" is 69 and becomes 169, ChrW(232) becomes 132, and "1" is 49 and
        ' becomes 149.
        Assert.Equal(ChrW(169) & ChrW(132) & ChrW(149), e.SimpleEncrypt("E" & ChrW(232) & "1"))
        ' Every letter of "Evdeza" is below 128, so the first pass lifts each one above 128. The
        ' second pass then brings each one back down by 100, so the method undoes itself on this
        ' text.
        Assert.Equal("Evdeza", e.SimpleEncrypt(e.SimpleEncrypt("Evdeza")))
    End Sub
End Class
