Imports System.IO
Imports Microsoft.Win32
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports Xunit

''' <summary>
''' The add-in's life in the SolidWorks stand-in. The licence library refuses
''' every call, so each test begins behind the licence check.
''' </summary>
Public Class AddinTests
    ''' <summary>
    ''' The add-in's registry key under HKEY_CURRENT_USER. The tests below read its value "02" and
    ''' use its value "99" to control the unsupported-revision message.
    ''' </summary>
    Private Const CkitKey As String = "Software\CKIT\BTKIT0010100SWCK2010"
    ''' <summary>
    ''' Text follows the stub's "item@menu" form: the gear item under the kit's menu.
    ''' </summary>
    Private Const GearMenu As String = "標準平歯車作成ツール@コレクションキットR"
    Private ReadOnly app As New SldWorks()
    Private ReadOnly addin As New TeldaNor.SwAddin()

    Private ReadOnly Property Commands As CommandManager
        Get
            ' The cast to the stub's CommandManager exposes Groups and SavedGroupData, and the
            ' stub returns the same instance on each call.
            Return CType(app.GetCommandManager(1), CommandManager)
        End Get
    End Property

    <Fact>
    Public Sub Registration_WritesTheAddinKeys_AndUnregistrationDeletesThem()
        ' Both registry keys are named by the class GUID in braces.
        Dim guid = "{" & GetType(TeldaNor.SwAddin).GUID.ToString() & "}"
        TeldaNor.SwAddin.RegisterFunction(GetType(TeldaNor.SwAddin))
        Using key = Registry.LocalMachine.OpenSubKey("SOFTWARE\SolidWorks\Addins\" & guid)
            Assert.Equal({1, "TeldaNor", "TeldaNor"}, {key.GetValue(Nothing), key.GetValue("Description"), key.GetValue("Title")})
        End Using
        ' The per-user startup entry has an empty-named value of 1.
        Assert.Equal(1, Registry.CurrentUser.OpenSubKey("Software\SolidWorks\AddInsStartup\" & guid).GetValue(""))

        TeldaNor.SwAddin.UnregisterFunction(GetType(TeldaNor.SwAddin))
        Assert.Null(Registry.LocalMachine.OpenSubKey("SOFTWARE\SolidWorks\Addins\" & guid))
        Assert.Null(Registry.CurrentUser.OpenSubKey("Software\SolidWorks\AddInsStartup\" & guid))
    End Sub

    <Fact>
    Public Sub Connect_ReachesTheLicence_WhichRefuses_SoNothingIsAdded()
        ' Removing the key first, without throwing when it is absent, shows that ConnectToSW
        ' itself writes value "02" before the licence refuses.
        Registry.CurrentUser.DeleteSubKeyTree(CkitKey, False)
        Assert.False(addin.ConnectToSW(app, 1))
        ' The application is kept even though loading is refused.
        Assert.Same(app, addin.SwApp)
        Assert.Empty(app.Menus)
        Assert.Empty(Commands.Groups)
        Assert.Equal("Colection Kit", Registry.CurrentUser.OpenSubKey(CkitKey).GetValue("02"))
    End Sub

    <Fact>
    Public Sub Connect_RefusesUnsupportedRevisions_WithItsMessageAtMostOnceIn30Seconds()
        ' Value "99" is removed first so that the first refusal shows its box.
        Registry.CurrentUser.CreateSubKey(CkitKey).DeleteValue("99", False)
        Using boxes As New MessageBoxes()
            app.RevisionNumber = "34.0.0"
            Assert.False(addin.ConnectToSW(app, 1))
            ' For revision 34.0.0 the message names SolidWorks2026.
            Assert.Contains("SolidWorks2026", Assert.Single(boxes.Texts))

            ' The wait is a little over one second and well under 30, so the second refusal, for
            ' 30.5, must show no box.
            Threading.Thread.Sleep(1100)
            app.RevisionNumber = "30.5"
            Assert.False(addin.ConnectToSW(app, 1))
            Assert.Single(boxes.Texts)

            ' Deleting "99" lifts the limit at once, so the third call shows a box again. For 30.5
            ' it is the generic unsupported-version text, with no year.
            Registry.CurrentUser.OpenSubKey(CkitKey, True).DeleteValue("99")
            Assert.False(addin.ConnectToSW(app, 1))
            Assert.Equal(2, boxes.Texts.Count)
            Assert.Contains("未対応バージョン", boxes.Texts(1))
            Assert.DoesNotContain("2026", boxes.Texts(1))
        End Using
        ' A box shown writes "99" back.
        Assert.NotNull(Registry.CurrentUser.OpenSubKey(CkitKey).GetValue("99"))
        Assert.Empty(app.Menus)
    End Sub

    <Fact>
    Public Sub CommandGroup_HoldsTheGearCommandOnMenuAndToolbar_AndDropsASavedLayoutWithOtherIDs()
        addin.ConnectToSW(app, 1)
        ' A saved layout for group 0 whose IDs, {0, 5}, differ from the add-in's command list,
        ' {0}, makes the group be created ignoring the old layout. The stub then deletes that
        ' layout.
        Commands.SavedGroupData(0) = {0, 5}
        addin.AddCommandMgr()

        Dim group = Commands.Groups(0)
        Assert.Equal("Pririmex_SW_InvGear", group.Title)
        Dim folder = Path.GetDirectoryName(GetType(TeldaNor.SwAddin).Assembly.Location)
        Dim icons = {group.LargeIconList, group.SmallIconList, group.LargeMainIcon, group.SmallMainIcon}
        Assert.Equal({"ToolbarLarge", "ToolbarSmall", "MainIconLarge", "MainIconSmall"}.Select(Function(n) folder & "\" & n & ".bmp"), icons)
        Assert.All(icons, Sub(icon) Assert.True(File.Exists(CStr(icon).Replace("\", "/"))))
        Dim gear = Assert.Single(group.Items)
        Assert.Equal({"Gear", "GearEnable"}, {gear.Callback, gear.EnableMethod})
        Assert.True(group.HasMenu And group.HasToolbar And group.Active)
        Assert.False(Commands.SavedGroupData.ContainsKey(0))

        ' A saved layout matching {0} is kept, so the group reuses it.
        Commands.SavedGroupData(0) = {0}
        addin.AddCommandMgr()
        Assert.True(Commands.SavedGroupData.ContainsKey(0))
    End Sub

    <Fact>
    Public Sub Disconnect_RemovesThePartMenuItemAndTheCommandGroup_AndDropsTheApplication()
        addin.ConnectToSW(app, 1)
        addin.AddCommandMgr()
        ' The licence refusal means ConnectToSW added no menu items, so both are added here by
        ' hand. Only the part item should go on disconnect.
        app.AddMenuItem3(swDocumentTypes_e.swDocPART, 1, GearMenu, 0, "Gear", "GearEnable", "", "")
        app.AddMenuItem3(swDocumentTypes_e.swDocNONE, 1, "ライセンス返却@コレクションキットR", -1, "PririmexLHenkyaku", "", "", "")

        Assert.True(addin.DisconnectFromSW())
        Assert.Equal({"ライセンス返却@コレクションキットR"}, app.Menus.Select(Function(m) m.Text))
        Assert.Empty(Commands.Groups)
        Assert.Null(addin.SwApp)
    End Sub

    <Fact>
    Public Sub GearEnable_IsOneOnlyWhileAPartIsActive()
        addin.ConnectToSW(app, 1)
        ' With no active document the callback gives 0, then 1 for a part and 0 for an assembly.
        Assert.Equal(0, app.RunCallback("GearEnable"))
        app.NewPart()
        Assert.Equal(1, app.RunCallback("GearEnable"))
        app.NewAssembly()
        Assert.Equal(0, app.RunCallback("GearEnable"))
    End Sub

    <Fact>
    Public Sub Gear_WithTheLicenceRefused_ShowsItsMessageAndOpensNoDialog()
        addin.ConnectToSW(app, 1)
        app.NewPart()
        Using boxes As New MessageBoxes()
            app.RunCallback("Gear")
            Assert.Equal({"ライセンスの取得ができないため実行できません。"}, boxes.Texts)
        End Using
        ' A refused licence must leave no gear dialog among the open forms.
        Assert.Empty(Application.OpenForms.OfType(Of TeldaNor.CreateGearForm))
    End Sub

    <Fact>
    Public Sub LicenceMenu_TellsTheUserThatTheLicenceLibraryRefused()
        addin.ConnectToSW(app, 1)
        Using boxes As New MessageBoxes()
            app.RunCallback("PririmexLkcheck")
            app.RunCallback("PririmexLHenkyaku")
            Assert.Equal({"ライセンス情報を取得できません。", "ライセンスを返却できませんでした。"}, boxes.Texts)
        End Using
    End Sub
End Class
