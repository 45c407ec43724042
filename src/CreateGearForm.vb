' Collects the module, pressure angle, tooth count and optional extrusion depth for a standard
' spur gear, and passes them to Gear_Module.MakeGear for the active SolidWorks document. On load
' it fills the controls from Setup.ini beside the add-in assembly and uses fixed defaults for
' missing values. Three change handlers keep the read-only pitch and base diameter boxes in step
' with the inputs. KeyPress handlers limit which characters can be typed, and Validating handlers
' check ranges before focus leaves a box. The controls hold all the state, and MakeGear receives
' the controls themselves rather than parsed numbers.
Imports System.ComponentModel
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swpublished
Imports SolidWorks.Interop.swconst
Imports SolidWorksTools

Public Class CreateGearForm
    ''' <summary>
    ''' Closes the form without creating a gear.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Me.Close()
    End Sub

    Private Sub CreateGearForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim D_m, D_a As Double
        Dim D_z As Integer
        Dim db As Double
        Dim d As Double
        Dim MySB As New System.Text.StringBuilder(1024)
        Dim D_ext As Double

        '初期値ファイルの設定
        ModuleIni.iniFile = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location) + "\Setup.ini"

        Try
            ' A missing key returns the default "0.0", and Val turns that, or any text it cannot
            ' parse, into 0, which the check below replaces, so a missing m gives 1.0. The same
            ' buffer is reused for every key, so each value must be read out before the next call.
            ModuleIni.GetPrivateProfileString("Pririmex_SWInvGear", "m", "0.0", MySB, MySB.Capacity, ModuleIni.iniFile)
            D_m = Val(MySB.ToString)
            If D_m = 0.0 Then
                D_m = 1.0
            End If
            ComboBox_m.Text = D_m.ToString()

            ModuleIni.GetPrivateProfileString("Pririmex_SWInvGear", "a", "0.0", MySB, MySB.Capacity, ModuleIni.iniFile)
            D_a = Val(MySB.ToString)
            If D_a = 0.0 Then
                D_a = 20.0
            End If
            TextBox_a.Text = D_a.ToString()

            ModuleIni.GetPrivateProfileString("Pririmex_SWInvGear", "z", "0.0", MySB, MySB.Capacity, ModuleIni.iniFile)
            ' Val returns a Double, which is rounded into the Integer D_z, so a stored "20.6"
            ' becomes 21.
            D_z = Val(MySB.ToString)
            If D_z = 0 Then
                D_z = 20
            End If
            TextBox_z.Text = D_z.ToString()

            ' With the fallbacks m = 1 and z = 20, d = 20 and db is 20 times the cosine of
            ' deg2rad(20). Assigning Text above may already have fired the TextChanged handlers,
            ' but they read whatever the other boxes held at that moment, so both values are
            ' computed again here from the loaded numbers.
            d = D_z * D_m
            TextBox_pitch.Text = d.ToString()
            TextBox_pitch.Enabled = False

            db = d * Math.Cos(Gear_Module.deg2rad(D_a))
            TextBox_Base.Text = db.ToString()
            TextBox_Base.Enabled = False

            ' The preset list is added after the stored module was written to Text, so a value
            ' outside the list, such as 0.7, still shows.
            ComboBox_m.Items.AddRange(
            New String() {"0.1", "0.2", "0.3", "0.4", "0.5", "0.6", "0.8", "1",
                          "1.25", "1.5", "2", "2.5", "3", "4", "5", "6", "8", "10", "12", "16", "20", "25", "32", "40", "50"})

            ' 押し出し有無のフラグ
            ModuleIni.GetPrivateProfileString("Pririmex_SWInvGear", "extrudeVal", "0.0", MySB, MySB.Capacity, ModuleIni.iniFile)
            D_ext = Val(MySB.ToString)
            ' A stored 0 cannot be kept: it is read as missing and replaced by 2.0, even though
            ' validation accepts 0.
            If D_ext = 0.0 Then
                D_ext = 2.0
            End If
            TextBox_extrude.Text = D_ext.ToString()

            ModuleIni.GetPrivateProfileString("Pririmex_SWInvGear", "extrudeFlag", "0", MySB, MySB.Capacity, ModuleIni.iniFile)
            ' Only a value that rounds to 1 checks the box, and anything else, including a missing
            ' key, leaves it unchecked. Enabled is set here directly because CheckedChanged runs
            ' only when Checked actually changes.
            If CInt(Val(MySB.ToString)) = 1 Then
                CheckBox_extrude.Checked = True
                TextBox_extrude.Enabled = True
            Else
                CheckBox_extrude.Checked = False
                TextBox_extrude.Enabled = False
            End If


        Catch ex As Exception
            ' Any failure while reading or converting shows an error and closes the form during
            ' Load.
            MessageBox.Show("フォームの初期値を取得することができません。", "標準平歯車作成ツール")
            Me.Close()
        End Try

    End Sub

    ' Mono raises no TextChanged when a drop-down list's selection changes, so the selection is handled too.
    Private Sub ComboBox_m_TextChanged(sender As Object, e As EventArgs) Handles ComboBox_m.TextChanged, ComboBox_m.SelectedIndexChanged
        ' Empty or non-numeric fields read as 0 through Val, so d and db become 0 instead of
        ' raising an error. TextBox_z_TextChanged and TextBox_a_TextChanged repeat this
        ' calculation, so any change to the formula must be made in all three.
        Dim D_m, D_a, db, d As Double
        Dim D_z As Integer

        '値の更新
        D_m = Val(ComboBox_m.Text)
        D_a = Val(TextBox_a.Text)
        D_z = Val(TextBox_z.Text)

        d = D_z * D_m
        db = d * Math.Cos(Gear_Module.deg2rad(D_a))
        TextBox_pitch.Text = d.ToString()
        TextBox_pitch.Enabled = False
        TextBox_Base.Text = db.ToString()
        TextBox_Base.Enabled = False

    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click

        Dim swApp As SldWorks = Ckit.swApplication

        Try

            ' Without an active document nothing happens and the form stays open.
            Dim model As ModelDoc2 = swApp.ActiveDoc

            If model IsNot Nothing Then
                ' The first element of MakeGear's result being 0 counts as success. Any other
                ' value leaves the form open with no message, so the inputs can be changed and the
                ' button pressed again.
                If Gear_Module.MakeGear(swApp, model, Me, ComboBox_m, TextBox_z, TextBox_a, TextBox_extrude, CheckBox_extrude)(0) = 0 Then
                    MessageBox.Show("終了しました。", "標準平歯車作成ツール", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1, MessageBoxOptions.DefaultDesktopOnly)
                    Me.Close()
                End If
            End If

        Catch ex As Exception
            ' An exception during creation is reported, and the form closes.
            MessageBox.Show("歯車を作成することができません。", "標準平歯車作成ツール")
            Me.Close()
        End Try

    End Sub

    Private Sub CheckBox_extrude_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox_extrude.CheckedChanged
        ' Keeps the depth box editable only while extrusion is switched on.
        If CType(sender, CheckBox).Checked Then
            TextBox_extrude.Enabled = True
        Else
            TextBox_extrude.Enabled = False
        End If
    End Sub

    Private Sub TextBox_z_TextChanged(sender As Object, e As EventArgs) Handles TextBox_z.TextChanged
        Dim D_m, D_a, db, d As Double
        Dim D_z As Integer

        '値の更新
        D_m = Val(ComboBox_m.Text)
        D_a = Val(TextBox_a.Text)
        D_z = Val(TextBox_z.Text)

        d = D_z * D_m
        db = d * Math.Cos(Gear_Module.deg2rad(D_a))
        TextBox_pitch.Text = d.ToString()
        TextBox_pitch.Enabled = False
        TextBox_Base.Text = db.ToString()
        TextBox_Base.Enabled = False
    End Sub

    Private Sub TextBox_a_TextChanged(sender As Object, e As EventArgs) Handles TextBox_a.TextChanged
        Dim D_m, D_a, db, d As Double
        Dim D_z As Integer

        '値の更新
        D_m = Val(ComboBox_m.Text)
        D_a = Val(TextBox_a.Text)
        D_z = Val(TextBox_z.Text)

        d = D_z * D_m
        db = d * Math.Cos(Gear_Module.deg2rad(D_a))
        TextBox_pitch.Text = d.ToString()
        TextBox_pitch.Enabled = False
        TextBox_Base.Text = db.ToString()
        TextBox_Base.Enabled = False
    End Sub

    Private Sub TextBox_a_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox_a.KeyPress
        ' Periods are allowed so fractional degrees can be entered. More than one period can be
        ' typed, and Val stops reading at the second, so "20.5.1" is taken as 20.5. Backspace
        ' passes so that deletion still works.
        If Not ((e.KeyChar >= "0"c AndAlso e.KeyChar <= "9"c) _
            OrElse e.KeyChar = ControlChars.Back _
            OrElse e.KeyChar = ".") Then
            '0～9と、バックスペース、ピリオド以外の時は、イベントをキャンセルする
            e.Handled = True
        End If
    End Sub

    Private Sub TextBox_extrude_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox_extrude.KeyPress

        ' Only whole numbers can be typed here, so the depth can never be negative or fractional
        ' when entered by keyboard.
        If Not ((e.KeyChar >= "0"c AndAlso e.KeyChar <= "9"c) _
            OrElse e.KeyChar = ControlChars.Back) Then
            '0～9とバックスペース以外の時は、イベントをキャンセルする
            e.Handled = True
        End If

    End Sub

    Private Sub TextBox_a_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles TextBox_a.Validating

        ' An empty box reads as 0 and is rejected.
        Dim a As Double = Val(TextBox_a.Text)

        ' Both bounds are inclusive, as the message says; setting e.Cancel keeps the focus in the box.
        If a < 11.0 Or a > 45.0 Then
            MessageBox.Show("圧力角は11以上45以下の値を入力して下さい", "標準平歯車作成ツール", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, MessageBoxOptions.DefaultDesktopOnly)
            e.Cancel = True
        End If
    End Sub

    Private Sub TextBox_z_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles TextBox_z.Validating
        Dim z As Double = Val(TextBox_z.Text)

        ' The bounds are inclusive: 9 is rejected, while 10 and 50 pass. An empty box reads as 0,
        ' so it cannot be left empty.
        If z < 10.0 Or z > 50.0 Then
            MessageBox.Show("歯数は10以上50以下の値を入力して下さい", "標準平歯車作成ツール", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, MessageBoxOptions.DefaultDesktopOnly)
            e.Cancel = True
        End If
    End Sub

    Private Sub TextBox_z_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox_z.KeyPress
        If Not ((e.KeyChar >= "0"c AndAlso e.KeyChar <= "9"c) OrElse e.KeyChar = ControlChars.Back) Then
            '0～9と、バックスペース以外の時は、イベントをキャンセルする
            e.Handled = True
        End If
    End Sub

    Private Sub TextBox_extrude_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles TextBox_extrude.Validating
        Dim D_ext As Double

        ' A blank depth skips the range check and is accepted as it is.
        If TextBox_extrude.Text <> "" Then
            D_ext = Val(TextBox_extrude.Text)
            If D_ext < 0.0 Or D_ext > 1000.0 Then
                MessageBox.Show("押し出し値は0以上1000以下の値を入力してください", "標準平歯車作成ツール", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, MessageBoxOptions.DefaultDesktopOnly)
                e.Cancel = True
            End If
        End If
    End Sub

End Class
