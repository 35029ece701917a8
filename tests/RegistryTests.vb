Imports Xunit

''' <summary>
''' Writes numbered string and DWord values under the current user's Software key named by
''' GetMyGUID, reads them back, checks that an unset number reads as 0, then removes the key.
''' </summary>
Public Class RegistryTests

    <Fact>
    Public Sub NumberedValuesRoundTripUnderTheProgramsKey()
        Try
            RegistryValue_String(3) = "three"
            RegistryValue_DWord(1) = 5
            RegistryValue_DWord(2) = 7
            Assert.Equal("three", RegistryValue_String(3))
            Assert.Equal(5, RegistryValue_DWord(1))
            Assert.Equal(7, RegistryValue_DWord(2))
            Assert.Equal(0, RegistryValue_DWord(4))
            Assert.Equal("HKEY_CURRENT_USER\Software\" & GetMyGUID(), KeyName)
        Finally
            ' False stops the delete from throwing if the key was never created.
            Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree("Software\" & GetMyGUID(), False)
        End Try
    End Sub

End Class
