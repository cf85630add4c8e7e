Imports Xunit

Public Class CryptTests
    <Fact>
    Public Sub CryptTurnsAPasswordIntoItsStoredFormAndBack()
        ' Both installers' Crypt must meet the same rules: a stored form passed through Crypt
        ' again gives back the password, and the empty string stays empty.
        For Each crypt As Func(Of String, String) In New Func(Of String, String)() {AddressOf New DBCustomSGI.DBCustomSGI().Crypt, AddressOf New DBCustomSGI.DBDemoSpanish().Crypt}
            Dim stored As String = crypt("sgi")
            Assert.Equal(New Integer() {243, 231, 233}, stored.Select(Function(c) Asc(c)).ToArray())
            Assert.Equal("sgi", crypt(stored))
            Assert.Equal("", crypt(""))
        Next
    End Sub
End Class
