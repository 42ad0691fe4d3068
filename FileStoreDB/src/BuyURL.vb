Imports Microsoft.Win32

''' <summary>
''' Dynamically determine the Buy URL based on new reseller Registry entries.
''' </summary>
Public Class BuyURL

    ''' <summary>
    ''' These three values form the reseller registry path, so they must match the installed
    ''' entries exactly.
    ''' </summary>
    Private publisher As String = "JalviVo"
    Private appName As String = "FileStoreDB File Management Document Management"
    Private appVer As String = "2007.01.25"
    Private defaultUrl As String = _
                "http://www.shareit.com/product.html?productid=PRODUCT_ID&stylefrom=PRODUCT_ID&cookies=1"


    ''' <summary>
    ''' Launches the BuyURL using ProcessStartInfo
    ''' </summary>
    Public Sub OpenBuyUrl()
        Dim sBuyUrl As String = regGetBuyURL()
        Dim buyProc As Process = New Process()
        ' With no other settings, the shell opens the address in the default browser.
        buyProc.StartInfo.FileName = sBuyUrl
        buyProc.Start()
    End Sub


    ''' <summary>
    ''' Get the current Buy URL from the registry.  First, check the HKEY_LOCAL_MACHINE
    ''' Registry, then HKEY_CURRENT_USER.  If a Buy Url can't be found then assume it's the default.
    ''' </summary>
    Private Function regGetBuyURL() As String
        Dim localKey As RegistryKey
        Dim sBuyUrl As String = ""
        Dim sSubKey As String
        Dim sReturn As String

        'Reseller registry key
        'SOFTWARE\Digital River\SoftwarePassport\{publisher}\{appName}\{appVer}
        sSubKey = "SOFTWARE\Digital River\SoftwarePassport\" & publisher & _
                                          "\" & appName & "\" & appVer


        'First check HKEY_LOCAL_MACHINE
        localKey = Registry.LocalMachine.OpenSubKey(sSubKey)
        ' A machine-wide key wins: once it exists, the per-user key is never read, and an
        ' empty value there yields the default.
        If Not localKey Is Nothing Then
            ' A missing value returns Nothing, which VB compares equal to an empty string.
            sBuyUrl = localKey.GetValue("BuyUrl")
            If sBuyUrl = "" Then
                '2/19/07 change Buy url to shareit url
                sBuyUrl = defaultUrl
            End If
            Return sBuyUrl
        End If

        'Second check HKEY_CURRENT_USER
        localKey = Registry.CurrentUser.OpenSubKey(sSubKey)
        If Not localKey Is Nothing Then
            sReturn = localKey.GetValue("BuyUrl")
            ' Missing or empty per-user values fall through to the default.
            If Not sReturn = "" Then
                Return sReturn
            End If
        End If

        'If the registry entry is not found, return the default
        sBuyUrl = defaultUrl
        Return sBuyUrl

    End Function


End Class
