''' <summary>
''' Checks frmCallCenter's public helpers on a shown form: the client ini round trip, Decryptsql's
''' column expression, DecryptValue and GetStr. Tests that depend on the encryption type call Seed
''' first, so the setup row starts from seed.sql before SetEncType changes it.
''' </summary>
Public Class PublicCallTests

    <Fact>
    Sub ClientSetupSaveThenRead()
        Dim form As frmCallCenter = ShowForm()
        Dim value As String = Now.Ticks.ToString()

        form.clientSetupSave("TEST", "Saved", value)

        ' Section and key differ in case from the save, so lookup ignores case; a missing key
        ' reads as an empty string.
        Assert.Equal(value, form.clientSetupRead("test", "SAVED"))
        Assert.Equal("", form.clientSetupRead("TEST", "Missing"))
        form.Close()
    End Sub

    <Fact>
    Sub DecryptsqlDecryptsWhenSetupSaysY()
        Seed()
        SetEncType("y")
        Sql("INSERT INTO setup VALUES ('99', '1', HEX(AES_ENCRYPT(@p0, @p1)))", "홍길동", Key)
        Dim form As frmCallCenter = ShowForm()

        Dim rows = form.My_SELECT(Connect(), "SELECT " & form.Decryptsql("su_value", "plain") & " FROM setup WHERE su_kwamok = '99'")

        Assert.Equal("홍길동", rows.Rows(0)("plain"))
        form.Close()
    End Sub

    <Fact>
    Sub DecryptsqlLeavesTheColumnWhenSetupIsNotY()
        Seed()
        Dim form As frmCallCenter = ShowForm()

        Assert.Equal("su_value AS plain ", form.Decryptsql("su_value", "plain"))
        Assert.Equal("su_value", form.Decryptsql("su_value"))
        form.Close()
    End Sub

    <Fact>
    Sub DecryptValueDecryptsTypeHGivenOrFromTheSetup()
        Seed()
        Dim cipher As String = Encrypted("홍길동")
        Dim form As frmCallCenter = ShowForm()

        Assert.Equal("홍길동", form.DecryptValue(cipher, "H"))
        ' A Base64 value that does not decrypt under Key comes back as an empty string.
        Assert.Equal("", form.DecryptValue("UgW4A4Ub6Y6Za/wUBVeXKg==", "H"))
        Assert.Equal(cipher, form.DecryptValue(cipher))
        SetEncType("h")
        Assert.Equal("홍길동", form.DecryptValue(cipher))
        Assert.Equal(cipher, form.DecryptValue(cipher, "X"))
        form.Close()
    End Sub

    <Fact>
    Sub GetStrDropsNulTurnsQuotesAndCuts()
        Dim form As frmCallCenter = ShowForm()

        ' Cut to 4 gives "a`b", not "a`bc": text from the NUL on is dropped, and each quote
        ' becomes a backtick.
        Assert.Equal("a`b", form.GetStr("a'b" & vbNullChar & "cd", 4))
        Assert.Equal("x`y", form.GetStr("x'y"))
        form.Close()
    End Sub

End Class
