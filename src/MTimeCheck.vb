' Gates use of the tool behind a licence check that combines per-user registry bookkeeping with
' calls into a native licensing DLL. LicCheck reads and writes three values under a per-user key:
' the time of the last call ("01"), a status marker ("02"), and the time the countdown dialog was
' last shown ("03"). Its status marker is "Collection Kit" after a passed check and "Colection
' Kit" after a failed one. A failure at start-up that is followed within 30 seconds by another
' start-up call is answered False without calling the DLL again. NeedShowCountDown limits the
' countdown dialog to once per calendar day.
Imports Microsoft.Win32
Imports System.Runtime.InteropServices

Module MTimeCheck
    Public Const PROGRAM_ID As String = "BTKIT0010100SWCK2010"
    Public Const FLAG_TRIAL As String = "0"
    Public Const SW_TERGET_VERSION As String = "SW2023/SW2024/SW2025"
    Public Const TRIAL_DURATION As String = "30"

    ''' <summary>
    ''' The three native entry points take the program ID constant; LicCheck calls them in the order
    ''' initialise environment, regular check, and countdown dialog last.
    ''' </summary>
    Friend Declare Function sShowCountDownDialog Lib "btm64si.dll" (ByVal szProgramID As String, ByVal sMode As String) As Boolean

    Private Declare Function swRegularLicenseCheck2 Lib "btm64si.dll" (ByVal szProgramID As String) As Boolean

    Friend Declare Function sEnviromentInitialize Lib "btm64si.dll" (ByVal szProgramID As String, ByVal szTrialOnly As String _
        , ByVal szTarget As String, ByVal szUseDay As String) As Boolean

    Public ReadOnly DefautDate As Date = CDate("2010/03/01")
    ''' <summary>
    ''' Returns True only when the DLL accepts the environment and the licence. After that it
    ''' returns True directly when the dialog was already shown today, and otherwise returns the
    ''' dialog's result. Pass True from add-in start-up so that the 30-second retry short-cut
    ''' applies.
    ''' </summary>
    Public Function LicCheck(ByVal isBootSequence As Boolean) As Boolean
        Const REGKEY_UPPER1 As String = "Software\BRAVINOR\"

        Dim lastDStr As String
        Dim nowD As Date
        Dim lastD As Date
        Dim lastChkD As String
        Dim t As TimeSpan
        Dim status As String

        Try


            Dim swKey As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\CKIT\BTKIT0010100SWCK2010", True)

            ' On first use the key is created. lastChkD is set to DefautDate so that
            ' NeedShowCountDown sees an earlier day and the dialog is shown.
            If swKey Is Nothing Then
                '初回
                swKey = Registry.CurrentUser.CreateSubKey("Software\CKIT\BTKIT0010100SWCK2010")
                swKey.SetValue("01", Format(My.Computer.Clock.LocalTime, "yyyy'/'MM'/'dd HH':'mm':'ss"))
                swKey.SetValue("02", "Collection Kit")    '取得アドイン"Collection Kit"
                swKey.SetValue("03", Format(My.Computer.Clock.LocalTime, "yyyy'/'MM'/'dd HH':'mm':'ss"))

                lastChkD = CStr(DefautDate)
            Else
                lastDStr = CStr(swKey.GetValue("01", DefautDate))
                status = CStr(swKey.GetValue("02", "Colection Kit"))
                lastChkD = CStr(swKey.GetValue("03", DefautDate))
                lastD = CDate(lastDStr)
                ' The formatted string converts back to a Date, which drops fractions of a second
                ' before the subtraction.
                nowD = Format(My.Computer.Clock.LocalTime, "yyyy'/'MM'/'dd HH':'mm':'ss")

                t = nowD - lastD

                ' For example, if the last call failed 12 seconds ago and this is a start-up call,
                ' the DLL is not called and False is returned at once.
                If isBootSequence AndAlso status = "Colection Kit" AndAlso t.TotalSeconds >= 0 And t.TotalSeconds <= 30 Then
                    LicCheck = False
                    Exit Function
                End If
            End If

            ' A separate key gets its suppress flag only when it is first created; an existing
            ' value is left as it is.
            Dim innerKey As RegistryKey = Registry.CurrentUser.OpenSubKey(REGKEY_UPPER1 + PROGRAM_ID, True)

            If innerKey Is Nothing Then
                innerKey = Registry.CurrentUser.CreateSubKey(REGKEY_UPPER1 + PROGRAM_ID)
                innerKey.SetValue("SupressCountDownMessage", "1")
            End If


            ' Each failure path writes the failure marker before returning, so a start-up call
            ' within the next 30 seconds can take the short-cut.
            If Not (sEnviromentInitialize(PROGRAM_ID, FLAG_TRIAL, SW_TERGET_VERSION, TRIAL_DURATION)) Then
                swKey.SetValue("02", "Colection Kit")
                LicCheck = False
                Exit Function
            End If

            If Not (swRegularLicenseCheck2(PROGRAM_ID)) Then
                swKey.SetValue("02", "Colection Kit")
                LicCheck = False
                Exit Function
            End If
            ' change log path
            My.Computer.FileSystem.CreateDirectory("c:\Pririmex_SWUtility")

            swKey.SetValue("02", "Collection Kit")
            ' The "03" time is updated only when the dialog is about to be shown, so it records
            ' the last day the dialog appeared.
            If Not NeedShowCountDown(CDate(lastChkD)) Then
                LicCheck = True
                Exit Function
            End If
            swKey.SetValue("03", Format(My.Computer.Clock.LocalTime, "yyyy'/'MM'/'dd HH':'mm':'ss"))
            LicCheck = sShowCountDownDialog(PROGRAM_ID, "0")
        Catch ex As Exception
            ' Any exception also counts as a failure and leaves the failure marker, if the key
            ' exists.
            Dim swKey As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\CKIT\BTKIT0010100SWCK2010", True)

            If swKey IsNot Nothing Then
                swKey.SetValue("02", "Colection Kit")
            End If

            LicCheck = False

        Finally

            ' Runs after every exit, including Exit Function, so "01" always holds the end time of
            ' the latest call; this is the time the 30-second window is measured from.
            Dim swKey1 As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\CKIT\BTKIT0010100SWCK2010", True)

            If swKey1 IsNot Nothing Then
                swKey1.SetValue("01", Format(My.Computer.Clock.LocalTime, "yyyy'/'MM'/'dd HH':'mm':'ss"))
            End If

        End Try

    End Function

    Private Function NeedShowCountDown(ByVal lastCheckdate As Date) As Boolean

        '最終チェック日より翌日or未チェックならカウントダウンダイヤログを出す
        Dim nowD As Date
        nowD = Format(My.Computer.Clock.LocalTime, "yyyy'/'MM'/'dd HH':'mm':'ss")
        ' Compares against midnight of the last check day. For example, a last check at 23:00
        ' yesterday and now 00:10 gives 1 day 10 minutes, Days = 1, so the dialog is shown; any
        ' time on the same day gives 0.
        If (nowD - lastCheckdate.Date).Days > 0 Then
            Return True
        End If
        Return False

    End Function

End Module
