Imports SolidWorks.Interop.sldworks

''' <summary>
''' Holds the application SolidWorks handed to the add-in, the licence menu state, and the licence
''' menu commands.
''' </summary>
Module Ckit
    Public swApplication As SldWorks
    ' 1 when ConnectToSW added the licence menu items, 0 when they were already there.
    Public g_AddinMenuSW As Integer

    Private Declare Function sReturnLicense Lib "btm64si.dll" (ByVal szProgramID As String) As Boolean

    ''' <summary>
    ''' 残日数表示: shows the library's countdown dialog with the remaining licence days.
    ''' </summary>
    Public Sub Lkcheck()
        If Not (sEnviromentInitialize(PROGRAM_ID, FLAG_TRIAL, SW_TERGET_VERSION, TRIAL_DURATION) _
            AndAlso sShowCountDownDialog(PROGRAM_ID, "0")) Then
            MsgBox("ライセンス情報を取得できません。", vbExclamation, "ＣＡＤ便利ツール")
        End If
    End Sub

    ''' <summary>
    ''' ライセンス返却: hands the licence back through the library and says whether that worked.
    ''' </summary>
    Public Sub Henkyaku()
        If sEnviromentInitialize(PROGRAM_ID, FLAG_TRIAL, SW_TERGET_VERSION, TRIAL_DURATION) _
            AndAlso sReturnLicense(PROGRAM_ID) Then
            MsgBox("ライセンスを返却しました。", vbInformation, "ＣＡＤ便利ツール")
        Else
            MsgBox("ライセンスを返却できませんでした。", vbExclamation, "ＣＡＤ便利ツール")
        End If
    End Sub
End Module
