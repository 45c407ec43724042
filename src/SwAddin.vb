' Implements a SolidWorks add-in that registers itself through COM and, on connection, adds one
' gear command to part documents. ConnectToSW first refuses unsupported SolidWorks revisions and
' then refuses when LicCheck(True) fails; only after both gates pass does it add the part menu
' item, the command group and, once, the shared licence submenu items. SolidWorks later calls the
' named callbacks Gear and GearEnable, as well as the licence menu handlers, on this instance.
' Gear checks the licence again and checks the document units before it opens the gear form.
' DisconnectFromSW undoes the command group and the part menu item.
Option Explicit On
Imports System.Runtime.InteropServices
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports SolidWorks.Interop.swpublished
Imports SolidWorksTools
Imports SolidWorksTools.File

Imports Microsoft.Win32

<Guid("435A2218-77FB-4B28-9519-CB55FFB6DFC5"), ComVisible(True)>
<SwAddinAttribute(Description:="TeldaNor", Title:="TeldaNor", LoadAtStartup:=True)>
Public Class SwAddin
    Implements SolidWorks.Interop.swpublished.SwAddin


#Region "Local Variables"
    Dim WithEvents iSwApp As SldWorks

    Dim iCmdMgr As ICommandManager
    Dim addinID As Integer

    ''' <summary>
    ''' Created in ConnectToSW; nothing in the shown code adds entries to it.
    ''' </summary>
    Dim openDocs As Hashtable

    Dim SwEventPtr As SldWorks

    Dim iBmp As BitmapHandler
#End Region


#Region "Constants"
    Public Const mainCmdGroupID As Integer = 0
    Public Const mainItemID1 As Integer = 0

    Public Const flyoutGroupID As Integer = 91


    Public Sub New()
        MyBase.New()

    End Sub

#End Region

#Region "Properties"
    Public ReadOnly Property SwApp() As SldWorks
        Get
            Return iSwApp
        End Get
    End Property

    Public ReadOnly Property CmdMgr() As ICommandManager
        Get
            Return iCmdMgr
        End Get
    End Property

    Public ReadOnly Property OpenDocumentsTable() As Hashtable
        Get
            Return openDocs
        End Get
    End Property
#End Region

#Region "SolidWorks Registration"
    <ComRegisterFunction()> _
    Public Shared Sub RegisterFunction(ByVal t As Type)
        Dim attributes() As Object
        Dim SWattr As SwAddinAttribute = Nothing

        attributes = System.Attribute.GetCustomAttributes(GetType(SwAddin), GetType(SwAddinAttribute))

        If attributes.Length > 0 Then
            SWattr = DirectCast(attributes(0), SwAddinAttribute)
        End If

        Try
            Dim hklm As RegistryKey = Registry.LocalMachine
            Dim hkcu As RegistryKey = Registry.CurrentUser

            Dim keyname As String = "SOFTWARE\SolidWorks\Addins\{" + t.GUID.ToString() + "}"
            Dim addinkey As RegistryKey = hklm.CreateSubKey(keyname)
            addinkey.SetValue(Nothing, 1)
            addinkey.SetValue("Description", SWattr.Description)
            addinkey.SetValue("Title", SWattr.Title)

            keyname = "Software\SolidWorks\AddInsStartup\{" + t.GUID.ToString() + "}"
            hkcu.CreateSubKey(keyname).SetValue("", 1, RegistryValueKind.DWord)
        Catch nl As System.NullReferenceException
            Console.WriteLine("There was a problem registering this dll: SWattr is null.\n " + nl.Message)
            System.Windows.Forms.MessageBox.Show("There was a problem registering this dll: SWattr is null.\n" + nl.Message)
        Catch e As System.Exception
            Console.WriteLine("There was a problem registering this dll: " + e.Message)
            System.Windows.Forms.MessageBox.Show("There was a problem registering this dll: " + e.Message)
        End Try
    End Sub

    <ComUnregisterFunction()> _
    Public Shared Sub UnregisterFunction(ByVal t As Type)
        Try
            Dim hklm As RegistryKey = Registry.LocalMachine
            Dim hkcu As RegistryKey = Registry.CurrentUser

            Dim keyname As String = "SOFTWARE\SolidWorks\Addins\{" + t.GUID.ToString() + "}"
            hklm.DeleteSubKey(keyname)

            keyname = "Software\SolidWorks\AddInsStartup\{" + t.GUID.ToString() + "}"
            hkcu.DeleteSubKey(keyname)
        Catch nl As System.NullReferenceException
            Console.WriteLine("There was a problem unregistering this dll: SWattr is null.\n " + nl.Message)
            System.Windows.Forms.MessageBox.Show("There was a problem unregistering this dll: SWattr is null.\n" + nl.Message)
        Catch e As System.Exception
            Console.WriteLine("There was a problem unregistering this dll: " + e.Message)
            System.Windows.Forms.MessageBox.Show("There was a problem unregistering this dll: " + e.Message)
        End Try
    End Sub
#End Region

#Region "Callback Functions"
    ''' <summary>
    ''' Returns False without adding any UI when the revision is unsupported or the licence check
    ''' fails, so SolidWorks treats the add-in as not loaded.
    ''' </summary>
    Public Function ConnectToSW(ByVal ThisSW As Object, ByVal Cookie As Integer) As Boolean Implements SolidWorks.Interop.swpublished.SwAddin.ConnectToSW
        Ckit.swApplication = ThisSW
        iSwApp = ThisSW
        addinID = Cookie


        'Setup callbacks
        iSwApp.SetAddinCallbackInfo(0, Me, addinID)
        iCmdMgr = iSwApp.GetCommandManager(Cookie)

        SwEventPtr = iSwApp


        openDocs = New Hashtable

        Dim SWverStr As String
        Dim sp As Double
        Dim stt As String


        ' Val reads the leading digits of the revision string, for example "32.1.0" gives 32.
        ' Revisions 31 to 33 are accepted.
        SWverStr = Left(iSwApp.RevisionNumber, 2)
        sp = Val(SWverStr)
        If sp < 31 Or sp > 33 Then
            Dim lastD As Date
            Dim t As TimeSpan

            Dim swKey As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\CKIT\BTKIT0010100SWCK2010", True)
            If swKey IsNot Nothing Then
                ' "99" stores when the unsupported-version message was last shown. A repeat
                ' connection 0.5 to 30 seconds later returns False without showing the message
                ' again.
                lastD = CDate(CStr(swKey.GetValue("99", Format(My.Computer.Clock.LocalTime, "yyyy'/'MM'/'dd HH':'mm':'ss"))))
                t = CDate(Format(My.Computer.Clock.LocalTime, "yyyy'/'MM'/'dd HH':'mm':'ss")) - lastD
                If t.TotalSeconds >= 0.5 And t.TotalSeconds <= 30 Then
                    swKey.Close()
                    Return False
                End If
            End If

            stt = "現在、使用中のツールはSolidWorks2025対応版です。" + vbCr + vbCr
            If sp = 34 Then
                stt += "SolidWorks2026は、未対応バージョンのため、組込を中止します。"
            Else
                stt += "未対応バージョンのため、組込を中止します。"
            End If

            MsgBox(stt, vbExclamation, "ＣＡＤ便利ツール")
            If swKey IsNot Nothing Then
                swKey.SetValue("99", Format(My.Computer.Clock.LocalTime, "yyyy'/'MM'/'dd HH':'mm':'ss"))
                swKey.Close()
            Else
                Dim swKey1 As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey _
                ("Software\CKIT\BTKIT0010100SWCK2010")
                swKey1.SetValue("99", Format(My.Computer.Clock.LocalTime, "yyyy'/'MM'/'dd HH':'mm':'ss"))
                swKey1.Close()
            End If

            Return False
        End If
        If Not LicCheck(True) Then
            Return False
        End If

        ' The callback "Gear" and the enable method "GearEnable" are resolved by name on this
        ' instance.
        iSwApp.AddMenuItem3(swDocumentTypes_e.swDocPART, addinID, "標準平歯車作成ツール@コレクションキットR", 0, "Gear", "GearEnable", "標準平歯車作成ツール", "")
        Ckit.g_AddinMenuSW = 1
        AddCommandMgr()

        Dim i, cnt As Integer
        Dim sta2
        ' If a "ライセンス返却" item already exists under the shared submenu, the flag is cleared and the
        ' three licence items are not added a second time.
        cnt = iSwApp.Frame.GetSubMenuCount(swDocumentTypes_e.swDocNONE, "コレクションキットR")
        If cnt > 0 Then
            sta2 = iSwApp.Frame.GetSubMenus(swDocumentTypes_e.swDocNONE, "コレクションキットR")
            For i = 0 To cnt - 1
                If sta2(i) = "ライセンス返却" Then
                    Ckit.g_AddinMenuSW = 0
                    Exit For
                End If
            Next
        End If

        If Ckit.g_AddinMenuSW = 1 Then
            iSwApp.AddMenuItem3(swDocumentTypes_e.swDocNONE, addinID, "@コレクションキットR", -1, "", "", "コレクションキットR", "")
            iSwApp.AddMenuItem3(swDocumentTypes_e.swDocNONE, addinID, "ライセンス返却" + "@コレクションキットR", -1, "PririmexLHenkyaku", "", "コレクションキットR", "")
            iSwApp.AddMenuItem3(swDocumentTypes_e.swDocNONE, addinID, "残日数表示" + "@コレクションキットR", -1, "PririmexLkcheck", "", "コレクションキットR", "")
        End If

        Return True
    End Function

    Public Function DisconnectFromSW() As Boolean Implements SolidWorks.Interop.swpublished.SwAddin.DisconnectFromSW

        ' Only the command group and the part menu item are removed here. The licence menu items stay.
        RemoveCommandMgr()
        iSwApp.RemoveMenu(swDocumentTypes_e.swDocPART, "標準平歯車作成ツール@コレクションキットR", "")
        iSwApp = Nothing
        'The addin _must_ call GC.Collect() here in order to retrieve all managed code pointers 
        GC.Collect()

        DisconnectFromSW = True
    End Function

#End Region

#Region "UI Methods"
    ''' <summary>
    ''' Creates the command group with a single command that runs Gear, shown both in the menu and
    ''' on the toolbar. Icons are loaded from bitmaps next to the assembly, and a missing group or
    ''' assembly raises NullReferenceException.
    ''' </summary>
    Public Sub AddCommandMgr()

        If iBmp Is Nothing Then
            iBmp = New BitmapHandler()
        End If

        Dim thisAssembly As System.Reflection.Assembly
        Dim cmdGroup As SolidWorks.Interop.sldworks.CommandGroup

        Const menuText As String = "Pririmex_SW_InvGear"
        Const tabText As String = "Pririmex_SW_InvGear"

        thisAssembly = System.Reflection.Assembly.GetAssembly(Me.GetType())

        Dim I As Integer = 0

        Dim ignorePrevious As Boolean = False

        Dim data As Object = Nothing
        ' When SolidWorks has stored data for this group and the stored IDs differ from the
        ' current ones, ignorePrevious makes CreateCommandGroup2 discard the saved layout.
        Dim knowncmdGroup As Boolean = iCmdMgr.GetGroupDataFromRegistry(mainCmdGroupID, data)
        ' Holds a single element of value 0, which matches mainItemID1, the only command ID passed
        ' to AddCommandItem2.
        Dim knowncmdGroups(0) As Integer

        If knowncmdGroup AndAlso Not CompareIDs(data, knowncmdGroups) Then
            ignorePrevious = True
        End If


        cmdGroup = iCmdMgr.CreateCommandGroup2(mainCmdGroupID, menuText, tabText, "", -1, ignorePrevious, I)

        If cmdGroup Is Nothing Or thisAssembly Is Nothing Then
            Throw New NullReferenceException
        End If

        Dim ret1 As String = ""

        ret1 = System.IO.Path.GetDirectoryName(thisAssembly.Location)

        cmdGroup.LargeIconList = ret1 & "\ToolbarLarge.bmp"
        cmdGroup.SmallIconList = ret1 & "\ToolbarSmall.bmp"

        cmdGroup.LargeMainIcon = ret1 & "\MainIconLarge.bmp"
        cmdGroup.SmallMainIcon = ret1 & "\MainIconSmall.bmp"

        Dim cmdIndex As Integer
        ' Passed as the menu/toolbar option, where 3 combines the menu flag (1) and the toolbar
        ' flag (2); the image index argument is -1.
        cmdIndex = 3

        cmdGroup.AddCommandItem2("標準平歯車作成ツール", -1, "標準平歯車モデルを作成します。", "標準平歯車作成ツール", -1, "Gear", "GearEnable", mainItemID1, cmdIndex)

        cmdGroup.HasToolbar = True
        cmdGroup.HasMenu = True
        cmdGroup.Activate()

        thisAssembly = Nothing
    End Sub

    ''' <summary>
    ''' When ConnectToSW returned before AddCommandMgr ran, iBmp is Nothing; the resulting exception
    ''' is swallowed and RemoveCommandGroup is then not reached.
    ''' </summary>
    Public Sub RemoveCommandMgr()

        Try
            iBmp.Dispose()
            iCmdMgr.RemoveCommandGroup(mainCmdGroupID)
        Catch e As Exception
            ' Do nothing here... 
        End Try

    End Sub

    ''' <summary>
    ''' Compares the two lists as sorted multisets. For example, {2,1} and {1,2} are equal, {1} and
    ''' {1,1} differ by count, and two empty arrays are equal.
    ''' </summary>
    Public Function CompareIDs(ByVal storedIDs As Integer(), ByVal addinIDs As Integer()) As Boolean
        Dim storedList As System.Collections.Generic.List(Of Integer) = New System.Collections.Generic.List(Of Integer)(storedIDs)
        Dim addinList As System.Collections.Generic.List(Of Integer) = New System.Collections.Generic.List(Of Integer)(addinIDs)

        addinList.Sort()
        storedList.Sort()

        If addinList.Count <> storedList.Count Then
            Return False
        Else

            For i As Integer = 0 To addinList.Count - 1
                If addinList.Item(i) <> storedList.Item(i) Then
                    Return False
                End If
            Next i

        End If

        Return True
    End Function

    ''' <summary>
    ''' Passes False, so the 30-second start-up short-cut in LicCheck does not apply and the DLL is
    ''' always consulted. The form opens only when the active document uses the MMGS unit system.
    ''' </summary>
    Public Sub Gear()
        If Not LicCheck(False) Then
            MsgBox("ライセンスの取得ができないため実行できません。", vbExclamation, "ＣＡＤ便利ツール")
            Exit Sub
        End If

        ' GearEnable allows this command only when a part is active, so ActiveDoc is expected to
        ' be set here.
        If CType(SwApp.ActiveDoc, ModelDoc2).Extension.GetUserPreferenceInteger(swUserPreferenceIntegerValue_e.swUnitSystem, swUserPreferenceOption_e.swDetailingNoOptionSpecified) <> swUnitSystem_e.swUnitSystem_MMGS Then
            System.Windows.Forms.MessageBox.Show("単位をmmにしてください。", "標準平歯車作成ツール" _
                                                             , Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
            Exit Sub
        End If

        Dim frm As New TeldaNor.CreateGearForm
        frm.ShowDialog()
    End Sub

    ''' <summary>
    ''' SolidWorks polls this method to enable the command: 1 when the active document is a part, 0
    ''' when there is no document or the document is of another type.
    ''' </summary>
    Public Function GearEnable() As Integer

        Dim swModel As ModelDoc2
        swModel = iSwApp.ActiveDoc

        If swModel Is Nothing Then
            GearEnable = 0
        Else
            If swModel.GetType = swDocumentTypes_e.swDocPART Then

                GearEnable = 1
            Else
                GearEnable = 0
            End If
        End If

    End Function

    Public Sub PririmexLkcheck()
        Ckit.Lkcheck()
    End Sub

    Public Sub PririmexLHenkyaku()
        Ckit.Henkyaku()
    End Sub

#End Region

End Class
