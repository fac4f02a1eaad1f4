Imports System.IO
Imports Xunit

''' <summary>
''' The store's time on both print classes: the store's TimeDiff, else for store code 0 the TimeDiff
''' option of store 0, else the config's TimeDiff (90 in App.config).
''' </summary>
Public Class StoreTimeTests

    Private Shared Sub AssertShifted(ByVal minutes As Integer, ByVal read As Func(Of Date))
        Dim before = Date.Now
        ' Date.Now is read before and after the call, so the shifted time must lie in that window
        ' moved by minutes. For example, with 330, a window of 10:00:00 to 10:00:01 needs 15:30:00
        ' to 15:30:01.
        Dim shifted = read()
        Assert.InRange(shifted, before.AddMinutes(minutes), Date.Now.AddMinutes(minutes))
    End Sub

    <Theory>
    <InlineData("+330", 330)>
    <InlineData("-60", -60)>
    Public Sub AStoreShiftsByItsTimeDiff(ByVal timeDiff As String, ByVal minutes As Integer)
        ' TimeDiff is signed text in minutes, such as "+330" or "-60", and both print classes read
        ' it for store 23.
        Execute("UPDATE Store SET TimeDiff = @p0 WHERE StoreCode = 23", timeDiff)
        Try
            AssertShifted(minutes, AddressOf SetUp(New DraveTro).GetDateTime)
            AssertShifted(minutes, AddressOf SetUp(New DraveTroDetails).GetDateTime)
        Finally
            ' Puts back "+330", which the other tests expect.
            Execute("UPDATE Store SET TimeDiff = '+330' WHERE StoreCode = 23")
        End Try
    End Sub

    <Fact>
    Public Sub StoreCodeZeroReadsTheOptionThenTheConfig()
        ' A new DraveTroDetails has store code 0, so the Options row for store 0, "+330", applies.
        AssertShifted(330, AddressOf New DraveTroDetails().GetDateTime)
        Assert.Equal(Date.Now.AddMinutes(330).Date, DraveTro.GetDateOnly())
        Execute("DELETE FROM Options WHERE ParamKey = 'TimeDiff'")
        Try
            ' With the option gone, both classes fall back to the config's 90.
            AssertShifted(90, AddressOf New DraveTro().GetDateTime)
            AssertShifted(90, AddressOf New DraveTroDetails().GetDateTime)
        Finally
            ' Puts back the deleted row: key, store code 0, value.
            Execute("INSERT INTO Options VALUES ('TimeDiff', 0, '+330')")
        End Try
    End Sub

    <Fact>
    Public Sub NoTimeDiffAnywhereIsAnError()
        Dim config = Path.GetTempFileName()
        Execute("DELETE FROM Options WHERE ParamKey = 'TimeDiff'")
        Try
            ' Writes a copy of the config with the TimeDiff key renamed. ConfigurationManager
            ' caches settings per AppDomain, so only a fresh domain sees the change.
            File.WriteAllText(config, File.ReadAllText(AppDomain.CurrentDomain.SetupInformation.ConfigurationFile).Replace("""TimeDiff""", """Unset"""))
            Dim domain = AppDomain.CreateDomain("NoTimeDiff", Nothing, New AppDomainSetup With {.ApplicationBase = AppDomain.CurrentDomain.BaseDirectory, .ConfigurationFile = config})
            domain.DoCallBack(AddressOf ExpectNoTimeDiffError)
            AppDomain.Unload(domain)
        Finally
            ' The row and the temporary file are restored and removed even when the domain's check
            ' throws.
            Execute("INSERT INTO Options VALUES ('TimeDiff', 0, '+330')")
            File.Delete(config)
        End Try
    End Sub

    ''' <summary>
    ''' Runs in a domain whose config has no TimeDiff key.
    ''' </summary>
    Private Shared Sub ExpectNoTimeDiffError()
        ' With neither the option nor the config key, both classes raise the same message.
        Assert.Equal("TimeDiff Setting is not available in Session", Assert.Throws(Of ApplicationException)(AddressOf DraveTro.GetDateOnly).Message)
        Assert.Equal("TimeDiff Setting is not available in Session", Assert.Throws(Of ApplicationException)(AddressOf New DraveTroDetails().GetDateTime).Message)
    End Sub

End Class
