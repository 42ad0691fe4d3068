' Checks a licensee and company name pair against a fixed expected key and, on a match, stores a
' fingerprint of the machine in the registry; on a mismatch it deletes the stored settings
' instead. Activate runs the same character-shifting routine twice: first over the uppercased
' names, then over the C: disk size, the screen width and the user name. Class fields carry the
' loop state and the working strings between the two passes. Set both names through the properties
' before calling Activate. Every exception inside Activate is swallowed, so a failure gives the
' caller no error. The class compiles only when the WindowsCE symbol is undefined.
#If Not WindowsCE Then
Imports Microsoft.VisualBasic
Imports System.Convert
Imports System
Imports System.Management
Imports System.Windows.Forms
Public Class ActivateAssembly
    ''' <summary>
    ''' These fields hold the loop state of the shifting routine, and both passes in Activate reuse
    ''' them.
    ''' </summary>
    Private charIndex, charCode, shift, encodedCode As Integer
    Private source As String
    Private encoded As String = ""
    Private diskSize As String = ""
    Private screenWidth As String
    Private licensee As String = ""
    Private company As String = ""
    Private Structure TextHolder
        Dim Text As String
        Sub New(ByVal String1 As String)
            Text = String1
        End Sub
    End Structure
    ''' <summary>
    ''' Activate reads this value and CompanyName, uppercasing both first, so the check ignores
    ''' letter case.
    ''' </summary>
    Property LicenseeName() As String
        Get
            Return licensee
        End Get
        Set(ByVal Value As String)
            licensee = Value
        End Set
    End Property
    Property CompanyName() As String
        Get
            Return company
        End Get
        Set(ByVal Value As String)
            company = Value
        End Set
    End Property

    Public Sub Activate()
        Try
            Dim expectedKey As String
            ' Each term n * Year(Now) \ Year(Now) reduces to n, because the product is divided by
            ' the same nonzero year with integer division. The string is therefore a fixed run of
            ' Chr(n) characters that does not depend on the date.
            expectedKey = Chr(45 * Year(Now) \ Year(Now)) & Chr(52 * Year(Now) \ Year(Now)) & Chr(43 * Year(Now) \ Year(Now)) & Chr(56 * Year(Now) \ Year(Now)) & Chr(43 * Year(Now) \ Year(Now)) & Chr(52 * Year(Now) \ Year(Now)) & Chr(51 * Year(Now) \ Year(Now)) & Chr(45 * Year(Now) \ Year(Now)) & Chr(44 * Year(Now) \ Year(Now)) & Chr(54 * Year(Now) \ Year(Now)) & Chr(50 * Year(Now) \ Year(Now)) & Chr(52 * Year(Now) \ Year(Now)) & Chr(245 * Year(Now) \ Year(Now)) & Chr(43 * Year(Now) \ Year(Now)) & Chr(77 * Year(Now) \ Year(Now)) & Chr(68 * Year(Now) \ Year(Now)) & Chr(65 * Year(Now) \ Year(Now)) & Chr(68 * Year(Now) \ Year(Now)) & Chr(67 * Year(Now) \ Year(Now)) & Chr(30 * Year(Now) \ Year(Now)) & Chr(75 * Year(Now) \ Year(Now)) & Chr(61 * Year(Now) \ Year(Now)) & Chr(78 * Year(Now) \ Year(Now)) & Chr(31 * Year(Now) \ Year(Now)) & Chr(42 * Year(Now) \ Year(Now)) & Chr(74 * Year(Now) \ Year(Now)) & Chr(75 * Year(Now) \ Year(Now)) & Chr(62 * Year(Now) \ Year(Now)) & Chr(45 * Year(Now) \ Year(Now)) & _
                        Chr(81 * Year(Now) \ Year(Now)) & Chr(75 * Year(Now) \ Year(Now)) & Chr(75 * Year(Now) \ Year(Now)) & Chr(68 * Year(Now) \ Year(Now)) & Chr(83 * Year(Now) \ Year(Now)) & Chr(83 * Year(Now) \ Year(Now)) & Chr(73 * Year(Now) \ Year(Now)) & Chr(75 * Year(Now) \ Year(Now)) & Chr(78 * Year(Now) \ Year(Now)) & _
                        Chr(68 * Year(Now) \ Year(Now)) & Chr(80 * Year(Now) \ Year(Now)) & Chr(62 * Year(Now) \ Year(Now)) & Chr(83 * Year(Now) \ Year(Now)) & Chr(79 * Year(Now) \ Year(Now)) & Chr(69 * Year(Now) \ Year(Now)) & Chr(77 * Year(Now) \ Year(Now)) & Chr(80 * Year(Now) \ Year(Now)) & Chr(64 * Year(Now) \ Year(Now)) & Chr(62 * Year(Now) \ Year(Now)) & Chr(63 * Year(Now) \ Year(Now)) & Chr(76 * Year(Now) \ Year(Now)) & Chr(62 * Year(Now) \ Year(Now)) & Chr(75 * Year(Now) \ Year(Now)) & Chr(63 * Year(Now) \ Year(Now)) & Chr(45 * Year(Now) \ Year(Now)) & _
                        Chr(81 * Year(Now) \ Year(Now)) & Chr(70 * Year(Now) \ Year(Now)) & Chr(78 * Year(Now) \ Year(Now)) & Chr(67 * Year(Now) \ Year(Now)) & Chr(66 * Year(Now) \ Year(Now)) & Chr(30 * Year(Now) \ Year(Now)) & Chr(80 * Year(Now) \ Year(Now)) & Chr(74 * Year(Now) \ Year(Now)) & Chr(74 * Year(Now) \ Year(Now)) & Chr(72 * Year(Now) \ Year(Now)) & Chr(82 * Year(Now) \ Year(Now)) & Chr(82 * Year(Now) \ Year(Now)) & Chr(72 * Year(Now) \ Year(Now)) & _
                        Chr(74 * Year(Now) \ Year(Now)) & Chr(82 * Year(Now) \ Year(Now)) & Chr(30 * Year(Now) \ Year(Now)) & Chr(66 * Year(Now) \ Year(Now)) & Chr(78 * Year(Now) \ Year(Now)) & Chr(60 * Year(Now) \ Year(Now)) & Chr(86 * Year(Now) \ Year(Now)) & Chr(82 * Year(Now) \ Year(Now)) & Chr(67 * Year(Now) \ Year(Now)) & Chr(75 * Year(Now) \ Year(Now)) & Chr(78 * Year(Now) \ Year(Now)) & Chr(31 * Year(Now) \ Year(Now)) & Chr(66 * Year(Now) \ Year(Now)) & Chr(64 * Year(Now) \ Year(Now)) & Chr(90 * Year(Now) \ Year(Now)) & Chr(73 * Year(Now) \ Year(Now)) & Chr(64 * Year(Now) \ Year(Now)) & Chr(77 * Year(Now) \ Year(Now)) & Chr(65 * Year(Now) \ Year(Now)) & Chr(28 * Year(Now) \ Year(Now)) & Chr(78 * Year(Now) \ Year(Now)) & Chr(72 * Year(Now) \ Year(Now)) & Chr(80 * Year(Now) \ Year(Now)) & Chr(69 * Year(Now) \ Year(Now)) & Chr(63 * Year(Now) \ Year(Now))
            ' The caret separates the two names in the text that gets encoded.
            source = UCase(licensee) & "^" & UCase(company)
            shift = 5
            ' Shift is stepped down before each character is used, so it repeats 4, 3, 2, 1, 5, 4,
            ' and so on. For example, "A" (65) in first place becomes 65 - 4 = 61.
            For charIndex = 1 To Len(source)
                charCode = Asc(Mid(source, charIndex, 1))
                shift = IIf(shift <= 1, 5, shift - 1)
                ' Results that would be 32, 34, 9, 0 or 27 are remapped to 251, 253, 252, 242 or
                ' 245. A negative result makes Chr throw, and the outer Catch swallows it.
                encodedCode = IIf(charCode - shift = 32, 251, IIf(charCode - shift = 34, 253, IIf(charCode - shift = 9, 252, IIf(charCode - shift = 0, 242, IIf(charCode - shift = 27, 245, charCode - shift)))))
                encoded = encoded & Chr(encodedCode)
            Next
            ' The encoded text is reversed and trimmed before it is compared with the expected
            ' key.
            If expectedKey = Trim(StrReverse(encoded)) Then
                Dim disk As Management.ManagementBaseObject
                ' DriveType 3 limits the query to local fixed disks.
                Dim diskQuery As New SelectQuery("Win32_LogicalDisk", "DriveType=3")
                Dim diskSearcher As New ManagementObjectSearcher(diskQuery)
                Try
                    For Each disk In diskSearcher.Get
                        ' Only the disk named C: is used. If it is absent or WMI fails, diskSize
                        ' keeps its earlier value.
                        If disk("Name").ToString = "C:" Then
                            diskSize = disk("Size").ToString
                            Exit For
                        End If
                    Next
                Catch ex As Exception
                End Try
                ' Digits 1 to 9 are swapped for letters and 0 is left as is, so "1024" becomes
                ' "B0xC".
                diskSize = Replace(diskSize, "1", "B") : diskSize = Replace(diskSize, "2", "x") : diskSize = Replace(diskSize, "3", "a") : diskSize = Replace(diskSize, "4", "C") : diskSize = Replace(diskSize, "5", "d") : diskSize = Replace(diskSize, "6", "M") : diskSize = Replace(diskSize, "7", "t") : diskSize = Replace(diskSize, "8", "R") : diskSize = Replace(diskSize, "9", "i")
                ' The primary monitor width gets the same digit swap, so 1920 becomes "Bix0".
                screenWidth = CStr(SystemInformation.PrimaryMonitorSize.Width())
                screenWidth = Replace(screenWidth, "1", "B") : screenWidth = Replace(screenWidth, "2", "x") : screenWidth = Replace(screenWidth, "3", "a") : screenWidth = Replace(screenWidth, "4", "C") : screenWidth = Replace(screenWidth, "5", "d") : screenWidth = Replace(screenWidth, "6", "M") : screenWidth = Replace(screenWidth, "7", "t") : screenWidth = Replace(screenWidth, "8", "R") : screenWidth = Replace(screenWidth, "9", "i")
                ' This second pass encodes the disk size and screen width, then the user name
                ' after a caret, with shift restarted at 5.
                source = diskSize + screenWidth + "^" + SystemInformation.UserName
                encoded = ""
                shift = 5
                For charIndex = 1 To Len(source)
                    charCode = Asc(Mid(source, charIndex, 1))
                    shift = IIf(shift <= 1, 5, shift - 1)
                    encodedCode = IIf(charCode - shift = 32, 251, IIf(charCode - shift = 34, 253, IIf(charCode - shift = 9, 252, IIf(charCode - shift = 0, 242, IIf(charCode - shift = 27, 245, charCode - shift)))))
                    encoded = encoded & Chr(encodedCode)
                Next
                source = StrReverse(encoded)
                ' SaveSetting stores the reversed result under the current user's settings for
                ' DataGridColumns, in section "security", key "mark".
                SaveSetting("DataGridColumns", "security", "mark", source)
            Else
                ' This removes the whole DataGridColumns section. Any error raised here, such as
                ' for a missing section, is swallowed by the outer Catch.
                DeleteSetting("DataGridColumns")
            End If
        Catch ex As Exception
        End Try
    End Sub
End Class
#End If
