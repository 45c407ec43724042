' Builds a standard spur gear outline in a SolidWorks sketch from the module, tooth count and
' pressure angle typed into a form, and can also extrude it. MakeGear runs the flow. VariableSet
' checks the inputs, derives the gear circles and opens four CSV writers in the temp folder.
' CalcGear computes one tooth: its two involute flanks, its tip and root arcs, and radial lines
' when the root circle lies inside the base circle. CopyElement then writes rotated copies for the
' remaining teeth. Once the writers are closed, MergeFile joins the line, arc and spline files in
' that order; ReadEntList and SetElement parse the result back into elements, DrawGeo draws them,
' and DrawMain adds relations. All geometry is computed in millimetres and scaled to metres with
' Tol1 only at the SolidWorks calls.
Imports System.Windows.Forms
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst

''' <summary>
''' Tol1 is the one field the module declares. Every other value moves between the functions through
''' parameters, Gear_ParamClass, Gear_TempFileClass and Object return arrays.
''' </summary>
Module Gear_Module
    ''' <summary>
    ''' Besides scaling, the same 0.001 serves as the tolerance in mm when arcs are matched by
    ''' radius in SetDiameterDim, SetConcentric and SetCoradial, and as the smallest tooth depth dr0
    ''' that VariableSet accepts.
    ''' </summary>
    Public Const Tol1 = 0.001
    '↑コードは全てmm単位なので、1/1000を掛けてm単位に変換する定数


    '歯車真円図形を作成する下記関数
    Public Function MakeGear(ByVal iSwApp As SldWorks, ByVal swModel As ModelDoc2, ByVal FormMe As Form,
                             ByVal ComboBox_m As ComboBox, ByVal TextBox_z As TextBox,
                             ByVal TextBox_a As TextBox, ByVal TextBox_extrude As TextBox, ByVal CheckBox_extrude As CheckBox)

        'パターン元の要素1と要素2の座標をセットする。x、y成分があり、y=0を中心に点対象であること
        Dim pointArray1() As Gear_Point3DClass
        ' The steps below run strictly in order: validate and open the files, compute the first
        ' tooth, copy it, close the writers, merge, draw, then extrude or return to the sketch.
        ' Each step relies on the files or arrays the previous one left behind.
        Dim pointArray2() As Gear_Point3DClass

        '一個目の要素を取得する変数をセット
        Dim LinePointArray1(1) As Gear_Point3DClass
        ' Each array holds the root-circle end and the base-circle end of one radial line of the
        ' first tooth.
        Dim LinePointArray2(1) As Gear_Point3DClass

        '二個目の要素を取得する変数をセット
        Dim p0 As New Gear_Point3DClass
        Dim p1 As New Gear_Point3DClass
        Dim p2 As New Gear_Point3DClass
        ' These four angles are only passed along. CopyElement reassigns its own ByVal copies, and
        ' DrawGearSketch does not forward them to DrawGeo.
        Dim startang_deg As Double
        Dim endang_deg As Double
        Dim startang_rad As Double
        Dim endang_rad As Double

        ' Each array is an x,y pair in mm. Arrays 1 and 2 are the tip ends of the two flanks,
        ' which are the ends of the tip arc. Array 3 is the mirrored flank's root end turned back
        ' one pitch, and array 4 is the first flank's root end; these two are the ends of the root
        ' arc.
        Dim arcendpoint1(1) As Double
        Dim arcendpoint2(1) As Double
        Dim arcendpoint3(1) As Double
        Dim arcendpoint4(1) As Double

        Dim calParam As Gear_ParamClass
        Dim TempFile As Gear_TempFileClass
        Dim RetCode As Integer
        Dim DrawGearRetval As Object
        Dim DrawGearRetArray(1) As Object

        '歯車真円図形座標計算、及び一時ファイル作成を開始
        Dim SetRelationsFlag1 As Integer = 0
        ' MakeGear never changes either flag from 0, so DrawMain adds no diameter dimensions and
        ' no Fix relation on this path.
        Dim SetRelationsFlag2 As Integer = 0
        '変数初期化後、フォームの各項目を変数に移し、各種計算やチェックを行い、一時ファイルを作成する
        Dim VariableSetRetval = VariableSet(ComboBox_m, TextBox_z, TextBox_a, TextBox_extrude, CheckBox_extrude)
        ' VariableSet returns Nothing after showing an error box, and also without any box when
        ' dr0 is under Tol1. In both cases no temp writer has been opened yet, so there is nothing
        ' to close.
        If VariableSetRetval Is Nothing Then
            RetCode = -1
            DrawGearRetArray(0) = RetCode
            Return DrawGearRetArray
        Else
            ' VariableSet fills only slots 0 and 1 of its array.
            calParam = VariableSetRetval(0)
            TempFile = VariableSetRetval(1)
        End If

        '歯車用の最終座標計算を行く
        Dim CalGearRetArray = CalcGear(calParam, TempFile)
        ' Nothing means the flank tips crossed. The rows CalcGear wrote before that check are left
        ' in the temp files.
        If CalGearRetArray Is Nothing Then
            ' The temporary files are closed here too, or the next run can't write them.
            TempFile.swFile_SP.Close()
            TempFile.swFile_Line.Close()
            TempFile.swFile_ARC.Close()
            TempFile.swFile_Log.Close()
            MessageBox.Show("インボリュート図形が交差します。パラメータを見直して下さい", "標準平歯車作成ツール", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, MessageBoxOptions.DefaultDesktopOnly)
            RetCode = -2
            DrawGearRetArray(0) = RetCode
            Return DrawGearRetArray
        Else
            ' These slot indices must match RetObj in CalcGear. Slots 2–5 hold the root arc's
            ' angles, and slots 6–7 hold Nothing entries when calType is 1.
            pointArray1 = CalGearRetArray(0)
            pointArray2 = CalGearRetArray(1)

            startang_rad = CalGearRetArray(2)
            startang_deg = CalGearRetArray(3)
            endang_rad = CalGearRetArray(4)
            endang_deg = CalGearRetArray(5)

            LinePointArray1 = CalGearRetArray(6)
            LinePointArray2 = CalGearRetArray(7)

            arcendpoint1 = CalGearRetArray(8)
            arcendpoint2 = CalGearRetArray(9)
            arcendpoint3 = CalGearRetArray(10)
            arcendpoint4 = CalGearRetArray(11)

            '歯数分の要素を一時ファイルに書き込む
            CopyElement(calParam, TempFile, startang_rad, startang_deg, endang_rad, endang_deg,
                     pointArray1, pointArray2, LinePointArray1, LinePointArray2, arcendpoint1, arcendpoint2, arcendpoint3, arcendpoint4)

            '一時ファイルの書き込み終了
            TempFile.swFile_SP.Close()
            ' All writers are closed here, including SP above, before MergeFile reopens the files
            ' for reading. Closing flushes their buffered rows.
            TempFile.swFile_Line.Close()
            TempFile.swFile_ARC.Close()
            TempFile.swFile_Log.Close()


            '一時ファイルを結合する
            MergeFile(TempFile)

            '一時ファイルを全て作成後に開始
            ' 作図用の3次曲線を作図するプロシージャを実行する
            DrawGearRetval = DrawMain(iSwApp, swModel, FormMe, calParam, TempFile,
                            startang_rad, startang_deg, endang_rad, endang_deg,
                     pointArray1, pointArray2, LinePointArray1, LinePointArray2, arcendpoint1, arcendpoint2, arcendpoint3, arcendpoint4,
                     SetRelationsFlag1, SetRelationsFlag2)

            '押し出しチェックが入っていれば押し出しする
            If calParam.extrudeFlag = 1 And DrawGearRetval(0) = 0 Then
                ' This is reached only with extrudeFlag 1, which VariableSet allows only for
                ' depths from 1 to 400, and only when the gear was drawn.
                ExtrudeSketch(swModel, calParam.extrudeVal)
            Else
                ' This branch is also reached when drawing stopped, so EditSketch runs for every
                ' outcome except a finished drawing with extrusion.
                swModel.EditSketch()
            End If


            ' A drawing that stopped, −1 for no active sketch or −2 for existing sketch geometry,
            ' maps to −3.
            If DrawGearRetval(0) < 0 Then
                RetCode = -3
            End If
        End If

        ' Element 0 of the result is the code: 0 drawn, −1 input rejected, −2 flanks intersect, −3
        ' drawing stopped (no active sketch, or geometry already in it). Element 1 is the DrawMain
        ' result, or Nothing if drawing never ran.
        DrawGearRetArray(0) = RetCode
        DrawGearRetArray(1) = DrawGearRetval

        MakeGear = DrawGearRetArray
    End Function


    '入力値の各項目をチェックし、問題なければCSVファイルを開く
    Public Function VariableSet(ByVal ComboBox_m As ComboBox, ByVal TextBox_z As TextBox,
                        ByVal TextBox_a As TextBox, ByVal TextBox_extrude As TextBox, ByVal CheckBox_extrude As CheckBox)
        ' Reads and checks the form fields, stores accepted values in the ini file, derives the
        ' gear dimensions and opens the temp writers. It returns an Object array whose slot 0 is
        ' the parameters and slot 1 the temp files, or Nothing on rejection. Every rejection
        ' happens before any temp file is opened.
        Dim calParama As New Gear_ParamClass
        Dim TempFile As New Gear_TempFileClass

        Dim m As Double
        Dim a_deg As Double
        Dim a_rad As Double
        Dim d As Double
        Dim df As Double
        Dim da As Double
        Dim db As Double
        Dim rg As Double
        Dim s As Double
        Dim dr0 As Double
        Dim pitch_r As Double
        Dim pitchang_rad As Double
        Dim pitchang_deg As Double
        Dim sang_rad As Double
        Dim sang_deg As Double
        Dim lop As Integer

        Dim z As Integer

        Dim extrudeFlag As Integer
        Dim extrudeVal As Double
        Dim tempFilePath_LINE As String
        Dim tempFilePath_ARC As String
        Dim tempFilePath_SP As String
        Dim tempFilePath_ALL As String
        Dim swFile_SP As IO.StreamWriter
        Dim swFile_Line As IO.StreamWriter
        Dim swFile_ARC As IO.StreamWriter
        Dim swFile_Log As IO.StreamWriter

        ' Val reads the leading number and ignores trailing text, so "2mm" gives 2, and empty text
        ' gives 0, which the check below rejects.
        m = Val(ComboBox_m.Text)
        If m <= 0 Then
            MessageBox.Show("モジュールは0以上の値を入力して下さい", "標準平歯車作成ツール", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, MessageBoxOptions.DefaultDesktopOnly)
            Return Nothing
        End If

        ' Assigning Val's Double to an Integer rounds to the nearest whole number, with halves
        ' going to the even side. So 10.5 becomes 10 and is accepted, while 9.5 also becomes 10.
        z = Val(TextBox_z.Text)

        '歯数は10以上50以下まで
        If z < 10 Or z > 50 Then
            MessageBox.Show("歯数は10以上50以下の値を入力して下さい", "標準平歯車作成ツール", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, MessageBoxOptions.DefaultDesktopOnly)
            Return Nothing
        End If


        a_deg = Val(TextBox_a.Text)

        '圧力角は11以上45以下まで
        If a_deg < 11 Or a_deg > 45 Then
            MessageBox.Show("圧力角は11以上45以下の値を入力して下さい", "標準平歯車作成ツール", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, MessageBoxOptions.DefaultDesktopOnly)
            Return Nothing
        End If

        a_rad = deg2rad(a_deg)

        If CheckBox_extrude.Checked = True Then
            extrudeFlag = 1
        Else
            extrudeFlag = 0
        End If
        ' An unchecked box, or a depth of exactly 0, turns extrusion off. With the box checked,
        ' depths such as 0.5 or 500 are rejected below, while an unchecked box accepts any depth.
        extrudeVal = Val(TextBox_extrude.Text)
        If extrudeVal = 0 Then
            extrudeFlag = 0
        End If

        If (extrudeVal < 1 And extrudeFlag = 1) Or
            (extrudeVal > 400 And extrudeFlag = 1) Then
            MessageBox.Show("押し出しは1以上400以下の値を入力して下さい", "標準平歯車作成ツール", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, MessageBoxOptions.DefaultDesktopOnly)
            Return Nothing
        End If

        '値が全て正常だった場合、ini書き込み後処理続行
        WritePrivateProfileString("Pririmex_SWInvGear", "m", m.ToString, iniFile)
        WritePrivateProfileString("Pririmex_SWInvGear", "z", z.ToString, iniFile)
        WritePrivateProfileString("Pririmex_SWInvGear", "a", a_deg.ToString, iniFile)

        WritePrivateProfileString("Pririmex_SWInvGear", "extrudeFlag", extrudeFlag, iniFile)
        WritePrivateProfileString("Pririmex_SWInvGear", "extrudeVal", extrudeVal, iniFile)

        'ピッチ円-ピッチ円の分割数を決定する
        lop = 0

        ' lop is the number of spline points per flank. It is set to 0 just above, so it always
        ' ends as 10, giving 9 equal radial steps.
        If lop = 0 Then
            lop = 10
        End If

        '面時台において、動的処理となりうる条件分岐に対する処理条件値
        Dim calType As Integer
        Dim RoundInt As Integer = 0
        ' Coordinates in mm are rounded to 6 decimal places in SetElement, SetArc2 and
        ' SetSpline.
        If RoundInt < 6 Then
            RoundInt = 6
        End If

        ' Worked example with m = 2, z = 20, a = 20°: d = 40, da = 44, df = 35, db = 37.588 and rg
        ' = 18.794. Since df < db, calType is 0, dr0 = 3.206 and pitch_r = 0.356. The pitch angle
        ' is 18° and s = 3.1416.
        d = z * m
        ' These are full-depth proportions: an addendum of m and a dedendum of 1.25m put the tip
        ' at d + 2m and the root at d − 2.5m. The base circle diameter is d·cos a.
        da = d + 2 * m
        df = d - 2.5 * m
        db = d * Math.Cos(a_rad)

        '基礎円半径を設定
        rg = db / 2

        '基準ピッチ円歯厚をa_degに対しすべて計算
        s = Math.PI * m / 2

        ' calType 1 applies when the root circle is at or outside the base circle. For example, m
        ' = 1, z = 50, a = 20° gives df = 47.5 and db = 46.985, so the involute starts on the root
        ' circle, dr0 = (52 − 47.5)/2 = 2.25 and pitch_r = 0.25.
        If df < db Then
            calType = 0
        Else
            calType = 1
        End If

        If calType = 0 Then
            ' dr0 is the radial span the involute covers, from the larger of the base and root
            ' circles up to the tip. Dividing it by lop − 1 makes point lop − 1 land on the tip
            ' circle.
            dr0 = (da - db) / 2
            pitch_r = dr0 / (lop - 1)
        Else
            dr0 = (da - df) / 2
            pitch_r = dr0 / (lop - 1)
        End If

        '図形作図可能かどうか確認
        If dr0 < Tol1 Then
            Return Nothing
        End If

        'ピッチピッチ円の中心角度
        pitchang_rad = 2 * Math.PI / z
        pitchang_deg = rad2deg(pitchang_rad)

        '歯厚の角度
        sang_rad = s / (d * 0.5)
        ' sang is the tooth thickness expressed as a central angle: s divided by the pitch radius.
        ' In the worked example this is 3.1416 / 20 = 0.1571 rad, or 9°, half of the 18° pitch
        ' angle.
        sang_deg = rad2deg(sang_rad)

        'ファイル操作前の、日付時間取得
        Dim MyTime As Date = DateTime.Now
        ' The suffix joins day, hour, minute and second with no padding; day 7 at 9:05:30 gives
        ' 79530. It is used only when a base name fails FileWriteCheck.
        Dim append As String = MyTime.Day.ToString() + MyTime.Hour.ToString() + MyTime.Minute.ToString + MyTime.Second.ToString

        '一時ファイルを書き出す。まず複合体外形を書き出す
        'まず、同名のファイルに書き込む
        tempFilePath_SP = IO.Path.GetTempPath() + "DrawGear_SP.csv"

        'ファイルが読み取り専用で無いことを確認する

        '読み取り専用だった場合は、時間を付加する
        If FileWriteCheck(tempFilePath_SP) = False Then
            tempFilePath_SP = IO.Path.GetTempPath() + "DrawGear_SP" & append & ".csv"
        End If

        ' Each file is checked on its own, so some may keep the base name while others get the
        ' suffix. TempFile carries the chosen paths, so later steps never rebuild them.
        tempFilePath_LINE = IO.Path.GetTempPath() + "DrawGear_LINE.csv"
        If FileWriteCheck(tempFilePath_LINE) = False Then
            tempFilePath_LINE = IO.Path.GetTempPath() + "DrawGear_LINE" & append & ".csv"
        End If

        tempFilePath_ARC = IO.Path.GetTempPath() + "DrawGear_ARC.csv"
        If FileWriteCheck(tempFilePath_ARC) = False Then
            tempFilePath_ARC = IO.Path.GetTempPath() + "DrawGear_ARC" & append & ".csv"
        End If

        tempFilePath_ALL = IO.Path.GetTempPath() + "DrawGear.csv"
        If FileWriteCheck(tempFilePath_ALL) = False Then
            tempFilePath_ALL = IO.Path.GetTempPath() + "DrawGear" & append & ".csv"
        End If

        '読み取り専用ではないと断定できるため、読み取り専用ではない前提で書き込み処理を行う 
        swFile_SP = New IO.StreamWriter(
                tempFilePath_SP, False,
                System.Text.Encoding.GetEncoding("Shift_JIS"))

        swFile_Line = New IO.StreamWriter(
                tempFilePath_LINE, False,
                System.Text.Encoding.GetEncoding("Shift_JIS"))

        swFile_ARC = New IO.StreamWriter(
                tempFilePath_ARC, False,
                System.Text.Encoding.GetEncoding("Shift_JIS"))

        Dim TempFilePath As String

        ' Only the log writer is kept in TempFile, not this path.
        TempFilePath = IO.Path.GetTempPath() + "DrawGearLog.csv"

        'ファイルが読み取り専用で無いことを確認する

        '読み取り専用だった場合は、時間を付加する
        If FileWriteCheck(TempFilePath) = False Then
            TempFilePath = IO.Path.GetTempPath() + "DrawGearLog" & append & ".csv"
        End If


        swFile_Log = New IO.StreamWriter(
                TempFilePath, False,
                System.Text.Encoding.GetEncoding("Shift_JIS"))

        ' The log is a name,value CSV. CalcGear and LogWrite1 later append per-radius rows to it
        ' through the same writer.
        swFile_Log.WriteLine("モジュール," + m.ToString)
        swFile_Log.WriteLine("歯数," + z.ToString)
        swFile_Log.WriteLine("圧力角," + a_deg.ToString)
        swFile_Log.WriteLine("基準ピッチ円直径," + d.ToString)
        swFile_Log.WriteLine("歯先円直径," + da.ToString)
        swFile_Log.WriteLine("歯底円直径," + df.ToString)
        swFile_Log.WriteLine("基礎円直径," + db.ToString)
        swFile_Log.WriteLine("歯厚," + s.ToString)
        swFile_Log.WriteLine("歯厚角度," + sang_deg.ToString)

        ' Only slots 0 and 1 are filled, and MakeGear reads just those.
        Dim tempObj(26) As Object

        '一時ファイルを作成した後、コピー作業へ移行するための構造体にコピー
        calParama.m = m
        calParama.z = z
        calParama.a_deg = a_deg
        calParama.a_rad = a_rad
        calParama.extrudeFlag = extrudeFlag
        calParama.extrudeVal = extrudeVal
        calParama.d = d
        calParama.da = da
        calParama.df = df
        calParama.db = db
        calParama.rg = rg
        calParama.s = s
        calParama.dr0 = dr0
        calParama.pitch_r = pitch_r
        calParama.pitchang_rad = pitchang_rad
        calParama.pitchang_deg = pitchang_deg
        calParama.sang_rad = sang_rad
        calParama.sang_deg = sang_deg
        calParama.lop = lop
        calParama.calType = calType
        calParama.RoundInt = RoundInt

        TempFile.swFile_SP = swFile_SP
        TempFile.swFile_Line = swFile_Line
        TempFile.swFile_ARC = swFile_ARC
        TempFile.swFile_Log = swFile_Log
        TempFile.eFilePath_LINE = tempFilePath_LINE
        TempFile.eFilePath_ARC = tempFilePath_ARC
        TempFile.eFilePath_SP = tempFilePath_SP
        TempFile.eFilePath_ALL = tempFilePath_ALL

        tempObj(0) = calParama
        tempObj(1) = TempFile

        Return tempObj
    End Function

    '3次曲線でスケッチ線を作図するプロシージャを実行する
    Public Function DrawMain(ByVal iswApp As SldWorks, ByVal swModel As ModelDoc2, ByVal FormMe As Form,
                     ByVal Param As Gear_ParamClass, ByVal TempFile As Gear_TempFileClass,
                     ByVal startang_rad As Double, ByVal startang_deg As Double,
                     ByVal endang_rad As Double, ByVal endang_deg As Double,
                     ByVal pointArray1() As Gear_Point3DClass, ByVal pointArray2() As Gear_Point3DClass, ByVal linearray1() As Gear_Point3DClass, ByVal linearray2() As Gear_Point3DClass,
                     ByVal arcendpoint1() As Double, ByVal arcendpoint2() As Double, ByVal arcendpoint3() As Double, ByVal arcendpoint4() As Double,
                     ByVal SetRelationsFlag1 As Integer, ByVal SetRelationsFlag2 As Integer) As Object

        ' Draws the merged element list, then reopens the sketch just made to add relations to the
        ' root and tip arcs. It returns two slots: slot 0 is DrawGeo's code (0, −1 or −2), and
        ' slot 1 is the four relation codes, left Nothing when drawing stopped.
        Dim sp As New Gear_Point3DClass
        Dim retval As Integer
        Dim sg1 As Integer
        Dim sg2 As Integer
        Dim sg3 As Integer
        Dim sg4 As Integer

        Dim RetArray(1) As Object

        '一時ファイルを全て作成後に開始
        '「 作図開始位置」を探して読み込む
        sp = SetStartPoint(swModel)


        ' SetStartPoint reads the current selection, so it runs before anything is drawn or
        ' selected.
        retval = DrawGearSketch(FormMe, Param, TempFile, startang_rad, startang_deg, endang_rad, endang_deg,
                     pointArray1, pointArray2, linearray1, linearray2, arcendpoint1, arcendpoint2, arcendpoint3, arcendpoint4,
                     swModel, sp)
        ' The rebuild happens before the return code is checked, so a stopped drawing also ends
        ' with a rebuilt model.
        swModel.ForceRebuild3(True)

        If retval < 0 Then
            RetArray(0) = retval
            Return RetArray
        End If


        '作成した最後のスケッチを編集状態にする
        Dim swFeature As Feature
        Dim swFeatureName As String

        ' This relies on the sketch just drawn being the last feature added. SetCoradial,
        ' SetConcentric, SetDiameterDim and SetFixed need an active sketch and return 1–4 without one.
        swFeature = swModel.Extension.GetLastFeatureAdded
        swFeatureName = swFeature.Name

        ' Passing False replaces the selection rather than appending to it, so EditSketch opens
        ' only this feature's sketch.
        swFeature.Select(False)

        'フィーチャースケッチを編集状態にする

        swModel.EditSketch()


        '歯底円と歯先円に原点との同心拘束を設定する
        sg1 = SetConcentric(swModel, Param.df * 0.5)

        ' One root arc and one tip arc are made concentric with the origin. SetCoradial then ties
        ' all arcs of each radius together with a coradial relation, meaning a shared center and
        ' radius.
        sg2 = SetConcentric(swModel, Param.da * 0.5)

        '歯底円と歯先円に同半径拘束を設定する
        sg3 = SetCoradial(swModel, Param.df * 0.5)

        sg4 = SetCoradial(swModel, Param.da * 0.5)

        If SetRelationsFlag1 = 1 Then
            ' The dimension text positions are mm offsets: the pitch circle label at (−d/4, 0),
            ' the root at (df/4, 0) and the tip at (df/4, df/4).
            SetDiameterDim(iswApp, swModel, Param.d * 0.5, Param.d * -0.25, 0)
            SetDiameterDim(iswApp, swModel, Param.df * 0.5, Param.df * 0.25, 0)
            SetDiameterDim(iswApp, swModel, Param.da * 0.5, Param.df * 0.25, Param.df * 0.25)
        End If

        '追加してよいのかはわからないが、未追加だったリレーションを設定

        If SetRelationsFlag2 = 1 Then

            'スケッチ内の図形すべてを固定するリレーションを追加
            SetFixed(swModel)
        End If

        'sg1,sg2,sg3,sg4変数は戻り値がそうなっているに過ぎず、0以外にエラーはない
        Dim RetArrayEnd(3) As Integer
        ' Each slot is 0 when its relation call ran, or that call's no-sketch code: 2 for
        ' SetConcentric and 1 for SetCoradial.
        RetArrayEnd(0) = sg1
        RetArrayEnd(1) = sg2
        RetArrayEnd(2) = sg3
        RetArrayEnd(3) = sg4


        RetArray(0) = retval
        RetArray(1) = RetArrayEnd

        DrawMain = RetArray

    End Function


    'スケッチ内の形状をすべて固定するリレーションを追加する
    Public Function SetFixed(swModel As ModelDoc2) As Integer

        ' Selects every segment of the active sketch and adds one Fix relation to the whole
        ' selection. It returns 4 when no sketch is being edited, and 0 otherwise.
        Dim swSelMan As SelectionMgr = swModel.SelectionManager
        Dim swSketch As Sketch
        Dim swSketchSeg As Object
        Dim sw As Integer
        Dim countArc As Integer
        Dim lop As Integer

        swModel.ClearSelection2(True)

        swSketch = swModel.GetActiveSketch()

        If swSketch Is Nothing Then
            Return 4
        End If

        '複合体に隣接する円弧を数える（処理後、途中で削除する）
        countArc = swSketch.GetArcCount()

        swSketchSeg = swSketch.GetSketchSegments()

        '複合体に隣接する円弧の数だけループを回し円弧を選択する
        lop = UBound(swSketchSeg)

        ' The selection is cleared again so that only the sketch segments, each appended with
        ' Select(True), receive the constraint.
        swModel.ClearSelection2(True)

        For sw = 0 To lop
            CType(swSketchSeg(sw), SketchSegment).Select(True)
        Next

        swModel.SketchAddConstraints("sgFIXED")
        Return 0

    End Function

    'X,Y座標を設定する
    Public Function SetDiameterDim(ByVal iswApp As SldWorks, ByVal swModel As ModelDoc2, ByVal r1 As Double, ByVal dimx As Double, ByVal dimy As Double) As Integer

        ' Finds the first arc whose radius is within Tol1 mm of r1, selects it, and places a
        ' diameter dimension with its text at (dimx, dimy) mm. It returns 3 when no sketch is
        ' active. If no arc matches, the dimension call runs with nothing selected.
        Dim swSelMan As SelectionMgr = swModel.SelectionManager
        Dim swSketch As Sketch
        Dim swSketchSeg As Object
        Dim swSketchArc As SketchArc
        Dim swArcRadius As Double
        Dim sw As Integer
        Dim lop As Integer
        Dim countArc As Integer

        swModel.ClearSelection2(True)

        swSketch = swModel.GetActiveSketch()

        If swSketch Is Nothing Then
            Return 3
        End If

        '複合体に隣接する円弧を数える
        countArc = swSketch.GetArcCount()

        swSketchSeg = swSketch.GetSketchSegments()

        '複合体に隣接する円弧の数だけループを回し円弧を選択する
        lop = UBound(swSketchSeg)

        swModel.ClearSelection2(True)

        Dim swArcSeg As SketchSegment

        For sw = 0 To lop
            swArcSeg = swSketchSeg(sw)
            If swArcSeg.GetType() = swSketchSegments_e.swSketchARC Then
                swSketchArc = swArcSeg
                ' GetRadius is in metres, so multiplying by 1000 gives mm to compare with r1; for
                ' example, 0.022 m becomes 22 mm.
                swArcRadius = swSketchArc.GetRadius() * 1000
                If Math.Abs(swArcRadius - r1) < Tol1 Then
                    swArcSeg.Select(True)

                    Exit For
                End If
            End If
        Next
        ' The prompt for a dimension value is switched off so that adding the dimension opens no
        ' input box, and it is switched back on after the dimension is placed.
        iswApp.SetUserPreferenceToggle(swUserPreferenceToggle_e.swInputDimValOnCreate, False)

        Dim MyDim As Object

        ' dimx and dimy are in mm, and Tol1 converts them to metres for the API.
        MyDim = swModel.AddDiameterDimension(dimx * Tol1, dimy * Tol1, 0.0#)
        swModel.ClearSelection2(True)
        iswApp.SetUserPreferenceToggle(swUserPreferenceToggle_e.swInputDimValOnCreate, True)

        Return 0
    End Function

    '各円の中心に原点拘束を設定する
    Public Function SetConcentric(ByVal swModel As ModelDoc2, ByVal r1 As Double) As Integer

        ' Selects the sketch origin and the first arc of radius r1 (within Tol1 mm), then adds a
        ' Concentric relation between them. It returns 2 when no sketch is active.
        Dim swSelMan As SelectionMgr = swModel.SelectionManager
        Dim swSketch As Sketch
        Dim swSketchSeg As Object
        Dim swSketchArc As SketchArc
        Dim swArcRadius As Double
        Dim sw As Integer
        Dim lop As Integer
        Dim countArc As Integer

        swModel.ClearSelection2(True)

        swSketch = swModel.GetActiveSketch()

        If swSketch Is Nothing Then
            Return 2
        End If

        '複合体に隣接する円弧を数える
        countArc = swSketch.GetArcCount()

        swSketchSeg = swSketch.GetSketchSegments()

        '複合体に隣接する円弧の数だけループを回し円弧を選択する
        lop = UBound(swSketchSeg)

        swModel.ClearSelection2(True)

        '原点選択
        If Not swModel.Extension.SelectByID2("Point1@原点", "EXTSKETCHPOINT", 0#, 0#, 0#, True, 0, Nothing, 0) Then
            swModel.Extension.SelectByID2("Point1@Origin", "EXTSKETCHPOINT", 0#, 0#, 0#, True, 0, Nothing, 0)
        End If

        Dim swArcSeg As SketchSegment

        For sw = 0 To lop
            swArcSeg = swSketchSeg(sw)
            If swArcSeg.GetType() = swSketchSegments_e.swSketchARC Then
                swSketchArc = swArcSeg
                swArcRadius = swSketchArc.GetRadius() * 1000
                ' Exit For keeps the selection to the origin plus one arc. Other arcs of the same
                ' radius are left for SetCoradial.
                If Math.Abs(swArcRadius - r1) < Tol1 Then
                    swArcSeg.Select(True)

                    Exit For
                End If
            End If
        Next

        swModel.SketchAddConstraints("sgCONCENTRIC")

        Return 0
    End Function

    '各円に同半径拘束を設定する
    Public Function SetCoradial(ByVal swModel As ModelDoc2, ByVal r1 As Double) As Integer

        ' Selects every arc whose radius is within Tol1 mm of r1, sets each radius to exactly r1
        ' (SetRadius takes metres), and adds one coradial relation across all of them. It returns
        ' 1 when no sketch is active.
        Dim swSelMan As SelectionMgr = swModel.SelectionManager
        Dim swSketch As Sketch
        Dim swSketchSeg As Object
        Dim swSketchArc As SketchArc
        Dim swArcRadius As Double
        Dim sw As Integer
        Dim lop As Integer
        Dim countArc As Integer

        Dim RadBuff() As Double
        Dim RadVar As Integer

        swModel.ClearSelection2(True)

        swSketch = swModel.GetActiveSketch()

        If swSketch Is Nothing Then
            Return 1
        End If

        '複合体に隣接する円弧を数える
        countArc = swSketch.GetArcCount()

        swSketchSeg = swSketch.GetSketchSegments()

        '複合体に隣接する円弧の数だけループを回し円弧を選択する
        lop = UBound(swSketchSeg)


        RadVar = 0

        Dim swArcSeg As SketchSegment

        For sw = 0 To lop
            swArcSeg = swSketchSeg(sw)
            If swArcSeg.GetType() = swSketchSegments_e.swSketchARC Then

                ReDim Preserve RadBuff(countArc)
                countArc += 1
                swSketchArc = swArcSeg
                swArcRadius = swSketchArc.GetRadius() * 1000
                RadBuff(countArc - 1) = swArcRadius

                If Math.Abs(swArcRadius - r1) < Tol1 Then
                    ' The radius is set exactly before the relation is added, so the related arcs
                    ' already agree; for example, 21.9996 mm becomes 22 mm.
                    swSketchArc.SetRadius(r1 * Tol1)
                    swArcSeg.Select(True)

                    RadVar += 1
                End If

            End If
        Next

        swModel.SketchAddConstraints("sgCORADIAL")
        Return 0

    End Function


    ''' <summary>
    ''' Extrudes the active sketch as a single-direction blind feature, extrudeVal mm deep, with
    ''' Tol1 converting to metres. A negative depth takes the else branch, which sets
    ''' FeatureExtrusion2's third argument (reverse direction) and uses the magnitude. MakeGear
    ''' calls this only with depths of 1 to 400.
    ''' </summary>
    Public Sub ExtrudeSketch(ByVal swModel As ModelDoc2, ByVal extrudeVal As Double)

        Dim swFeatMgr As FeatureManager = swModel.FeatureManager

        If extrudeVal > 0 Then
            swFeatMgr.FeatureExtrusion2(True, False, False,
                                        0, 0, extrudeVal * Tol1, 0.01,
                                        False, False,
                                        False, False, 0.0, 0.0,
                                        False, False, False, False,
                                        True, True, True, 0, 0.0,
                                        False)
        Else
            extrudeVal = Math.Abs(extrudeVal)
            swFeatMgr.FeatureExtrusion2(True, False, True,
                                        0, 0, extrudeVal * Tol1, 0.01,
                                        False, False,
                                        False, False, 0.0, 0.0,
                                        False, False, False, False,
                                        True, True, True, 0, 0.0,
                                        False)

        End If
    End Sub


    '以降書き込んだリストをCSV読み取りにより読み込み処理を行い、指定された半径でスケッチを行う
    Public Function ReadEntList(ByVal ListName As String) As String()
        ' Reads the merged CSV back as one string per row, keeping only the fields each row type
        ' uses: six for ARC, five for LINE, and two for BSPLINE headers and x,y coordinate rows.
        ' It returns Nothing for an empty file.
        Dim c As Integer
        Dim sentence As String
        Dim LineArray() As String
        Dim tmpstr As String
        Dim splinenum As Integer

        c = -1
        LineArray = Nothing

        ' Code page 932 is Shift_JIS, the encoding the writers used.
        Dim parser As New FileIO.TextFieldParser(ListName, System.Text.Encoding.GetEncoding(932))
        parser.TextFieldType = FileIO.FieldType.Delimited '初期値はDelimited
        parser.Delimiters = New String() {","}
        ' The parser removes quotes, but the fields are rejoined with plain commas, so a field
        ' that held a comma would be split again by SetElement.
        parser.HasFieldsEnclosedInQuotes = True
        parser.TrimWhiteSpace = False

        sentence = ""
        '区切られたフィールドをReadFieldsメソッドを使って読み込む
        While Not parser.EndOfData

            Dim row As String() = parser.ReadFields()

            tmpstr = ""

            ' Every row written by CalcGear and CopyElement has exactly the field count read here
            ' for its type. A shorter row would raise an index error.
            sentence = row(0)
            Select Case sentence
                Case "ARC"
                    tmpstr = row(0) + "," + row(1) + "," + row(2) + "," + row(3) + "," + row(4) + "," + row(5)
                Case "LINE"
                    tmpstr = row(0) + "," + row(1) + "," + row(2) + "," + row(3) + "," + row(4)
                Case "BSPLINE"
                    tmpstr = row(0) + "," + row(1)
                    splinenum = Val(row(1))
                Case Else
                    tmpstr = row(0) + "," + row(1)
            End Select

            c = c + 1

            ' The array grows by one on every row. As an example of its size, z = 50 with calType
            ' 0 gives 50 × 26 = 1300 rows: two 11-row spline blocks, two arcs and two lines per
            ' tooth.
            ReDim Preserve LineArray(c)
            LineArray(c) = tmpstr

        End While

        parser.Close()

        ReadEntList = LineArray


    End Function

    '2次元空間の座標を回転させる
    Public Function RotatePoint(ByVal x As Double, ByVal y As Double, ByVal rang As Double) As Gear_Point3DClass
        ' Rotates (x, y) counter-clockwise about the origin by rang radians, leaving z at 0. For
        ' example, (22, 0) turned by π/2 gives about (0, 22).
        Dim myPoint3d As New Gear_Point3DClass
        Dim rx As Double
        Dim ry As Double

        rx = x * Math.Cos(rang) - y * Math.Sin(rang)
        ry = x * Math.Sin(rang) + y * Math.Cos(rang)

        myPoint3d.x = rx
        myPoint3d.y = ry

        Return myPoint3d

    End Function

    '2次元ベクトル間の角度を計算する
    Public Function CalcAng(ByVal v0 As Gear_Point3DClass, ByVal v1 As Gear_Point3DClass) As Double
        ' Gives the unsigned angle from the dot product, always between 0 and π, so it cannot tell
        ' which way one vector turns from the other. A zero-length vector makes 0/0, and the
        ' result is NaN rather than an exception.
        Dim Theta As Double
        Dim vl0 As Double
        Dim vl1 As Double
        Dim cosu As Double

        cosu = inner_product(v0, v1)

        vl0 = vecLeng(v0)

        vl1 = vecLeng(v1)

        Theta = Math.Acos(cosu / (vl0 * vl1))

        Return Theta

    End Function


    ''' <summary>
    ''' Dot product of the x and y parts only; z is ignored.
    ''' </summary>
    Public Function inner_product(ByVal v0 As Gear_Point3DClass, ByVal v1 As Gear_Point3DClass) As Double
        Dim inp As Double

        '2次元まで対応
        inp = v0.x * v1.x + v0.y * v1.y

        Return inp

    End Function

    'ベクトルの大きさを求める関数
    Public Function vecLeng(ByVal v0 As Gear_Point3DClass) As Double
        ' Length from x and y only; for example, (3, 4) gives 5.
        Dim Le As Double
        '2次元まで対応
        Le = Math.Sqrt(v0.x ^ 2 + v0.y ^ 2)

        Return Le
    End Function

    '2種類の角度の定義を作るため、関数化する
    Public Function deg2rad(ByVal deg As Double) As Double
        ' For example, 20° gives 0.3491 rad.
        Dim rad As Double

        rad = (deg / 180) * Math.PI

        Return rad

    End Function

    ''' <summary>
    ''' Inverse of deg2rad: π/10 gives 18°.
    ''' </summary>
    Public Function rad2deg(ByVal rad As Double) As Double
        Dim deg As Double

        deg = (rad / Math.PI) * 180

        Return deg

    End Function

    '2次元座標間の距離を求める
    Public Function getdistance(ByVal x0 As Double, ByVal y0 As Double, ByVal x1 As Double, ByVal y1 As Double) As Double
        ' Euclidean distance. LogWrite1 uses it from the origin to check the radius of an involute
        ' point.
        Dim r As Double

        r = Math.Sqrt((x1 - x0) ^ 2 + (y1 - y0) ^ 2)

        Return r

    End Function

    'Y軸のミラーコピーを行う
    Public Function YmirrPoint(ByVal x As Double, ByVal y As Double) As Gear_Point3DClass
        ' Negates y, which reflects the point across the x-axis: (22, −0.69) becomes (22, 0.69).
        Dim mirPoint As New Gear_Point3DClass

        mirPoint.x = x
        mirPoint.y = y * -1

        Return mirPoint
    End Function

    ''' <summary>
    ''' Returns the polar angles of p1 and p2 about cp, each in 0..2π, plus the sweep from start to
    ''' end. The sweep is counter-clockwise unless rot is 2, which gives the clockwise sweep. Each
    ''' call in this module passes rot 1, with the origin as cp.
    ''' </summary>
    Public Function SetArcAng(ByVal p1 As Gear_Point3DClass, ByVal p2 As Gear_Point3DClass, ByVal cp As Gear_Point3DClass, ByVal rot As Integer) As Gear_ArcAngClass
        Dim d1 As Gear_Point3DClass
        Dim d2 As Gear_Point3DClass
        Dim rg As Double
        Dim rh As Double
        Dim rp As Double
        Dim buf As Double
        Dim ArcAng As New Gear_ArcAngClass

        d1 = New Gear_Point3DClass
        d2 = New Gear_Point3DClass

        '2次元座標において、Y座標がx=0の時、正負の90度が求められることに注意する
        d1.x = p1.x - cp.x
        d1.y = p1.y - cp.y

        d2.x = p2.x - cp.x
        d2.y = p2.y - cp.y

        ' A point straight above cp gives π/2; a point straight below, or exactly on cp, gives
        ' 3π/2.
        If d1.x = 0 Then
            If d1.y > 0 Then
                rg = Math.PI / 2
            Else
                rg = Math.PI * 3 / 2
            End If
        Else
            ' Atan covers only −π/2..π/2, so the sign of x picks the quadrant. For example, (−1,
            ' −1) gives Atan 0.785, which becomes 3.927 (225°) since x < 0; (1, −1) gives −0.785,
            ' which becomes 5.498 (315°) since x > 0.
            rg = Math.Atan(d1.y / d1.x)

            If rg = 0 And d1.x < 0 Then
                buf = Math.PI
            End If

            If rg = 0 And d1.x >= 0 Then
                buf = 0
            End If

            If rg > 0 And rg < Math.PI / 2 Then
                If d1.x < 0 Then
                    buf = rg + Math.PI
                Else
                    buf = rg
                End If
            End If

            If rg < 0 Then
                If d1.x > 0 Then
                    buf = Math.PI * 2 + rg
                Else
                    buf = Math.PI + rg
                End If
            End If

            ' Exactly one branch above sets buf, so every d1 with x ≠ 0 ends up in 0..2π.
            rg = buf

        End If


        ' The end point goes through the same quadrant mapping.
        If d2.x = 0 Then
            If d2.y > 0 Then
                rh = Math.PI / 2
            Else
                rh = Math.PI * 3 / 2
            End If
        Else
            rh = Math.Atan(d2.y / d2.x)

            If rh = 0 And d2.x < 0 Then
                buf = Math.PI
            End If

            If rh = 0 And d2.x >= 0 Then
                buf = 0
            End If


            If rh > 0 And rh < Math.PI / 2 Then
                If d2.x < 0 Then
                    buf = rh + Math.PI
                Else
                    buf = rh
                End If
            End If

            If rh < 0 Then
                If d2.x > 0 Then
                    buf = Math.PI * 2 + rh
                Else
                    buf = Math.PI + rh
                End If
            End If

            rh = buf

        End If

        ' With the two angles above, rot 1 gives 5.498 − 3.927 = 1.571 (90°). When the start angle
        ' is the larger one, such as 350° to 10°, the sweep wraps: 360 − 350 + 10 = 20°.
        If rot = 2 Then
            If rg > rh Then
                rp = rg - rh
            Else
                rp = rg - (rh - Math.PI * 2)
            End If

        Else
            If rg > rh Then
                rp = Math.PI * 2 - rg + rh
            Else
                rp = rh - rg
            End If
        End If

        ArcAng.startAng = rg
        ArcAng.endAng = rh
        ArcAng.sweepAng = rp

        Return ArcAng

    End Function


    ''' <summary>
    ''' Logs the involute point at radius r for base radius rg, before any tooth rotation. The row
    ''' holds the label, r, the pressure and involute angles in degrees, X, Y, the roll angle in
    ''' degrees and the distance from the origin. That distance equals rg/cos θ, so it should match
    ''' r; it is 20 at the worked example's pitch circle.
    ''' </summary>
    Public Sub LogWrite1(ByVal r As Double, ByVal rg As Double, ByVal swFile2 As IO.StreamWriter, ByVal s0 As String)
        Dim myArray(3) As Double
        Dim myX As Double
        Dim myY As Double
        Dim mydistance As Double

        myArray = GetTheta_fai(r, rg)

        Dim rollAng As Double
        Dim rollAng_deg As Double

        ' θ + inv θ equals tan θ, the involute's roll parameter at radius r.
        rollAng = myArray(0) + myArray(2)
        rollAng_deg = rad2deg(rollAng)
        myX = rg * (Math.Cos(rollAng) + rollAng * Math.Sin(rollAng))
        myY = rg * (Math.Sin(rollAng) - rollAng * Math.Cos(rollAng))
        mydistance = getdistance(0, 0, myX, myY)
        swFile2.WriteLine(s0 + "," + r.ToString + ",角度," + myArray(1).ToString + "," + myArray(3).ToString() + ",X," + myX.ToString + ",Y," + myY.ToString() + "," + rollAng_deg.ToString + ",距離," + mydistance.ToString)

    End Sub


    ''' <summary>
    ''' Returns {θ rad, θ deg, inv θ rad, inv θ deg}, where θ = atan(√(r² − rg²)/rg) is the pressure
    ''' angle at radius r and inv θ = tan θ − θ. With r = 20 and rg = 18.794, θ is 0.3491 rad (20°)
    ''' and inv θ is 0.014904 rad (0.854°). A radius below rg gives NaN.
    ''' </summary>
    Public Function GetTheta_fai(ByVal r As Double, ByVal rg As Double) As Double()
        Dim TheFai(3) As Double
        Dim myTheta_rad As Double
        Dim myTheta_deg As Double
        Dim myFai_rad As Double
        Dim myFai_deg As Double


        myTheta_rad = Math.Atan(Math.Sqrt(r ^ 2 - rg ^ 2) / rg)
        myTheta_deg = rad2deg(myTheta_rad)
        myFai_rad = Math.Tan(myTheta_rad) - myTheta_rad
        myFai_deg = rad2deg(myFai_rad)
        TheFai(0) = myTheta_rad
        TheFai(1) = myTheta_deg
        TheFai(2) = myFai_rad
        TheFai(3) = myFai_deg
        Return TheFai


    End Function

    'Point3DClassを設定する関数
    Public Function SetPoint3DClass(ByVal x As Double, ByVal y As Double, ByVal z As Double) As Gear_Point3DClass
        Dim p3d As Gear_Point3DClass
        p3d = New Gear_Point3DClass

        p3d.x = x
        p3d.y = y
        p3d.z = z

        Return p3d
    End Function

    'ファイルを指定の順番に読み込み、ひとつのファイルに結合する
    Public Sub MergeFile(ByVal TempFile As Gear_TempFileClass)

        ' Concatenates the line, arc and spline temp files, in that order, into eFilePath_ALL,
        ' overwriting it. The writers must already be closed, or their buffered rows are missing.
        ' One reader is reused: when a file ends it is closed and the next opened, and the new
        ' file's first row is written in the same pass.
        Dim readLine1 As String
        Dim addnum As Integer

        addnum = 0

        Dim swFile_all As IO.StreamWriter = New IO.StreamWriter(
                        TempFile.eFilePath_ALL, False,
                        System.Text.Encoding.GetEncoding("Shift_JIS"))


        ' VariableSet always creates the line file. For calType 1 it is empty, and the first read
        ' moves straight on to the arc file.
        If IO.File.Exists(TempFile.eFilePath_LINE) Then
            Dim sr As New IO.StreamReader(TempFile.eFilePath_LINE, System.Text.Encoding.Default)

            readLine1 = ""
            ' The loop exits as soon as the spline file ends (addnum 3), so no blank line follows
            ' the last row.
            Do While Not readLine1 Is Nothing

                readLine1 = sr.ReadLine()
                If readLine1 Is Nothing Then

                    sr.Close()

                    addnum = addnum + 1
                    If addnum = 1 Then
                        sr = New IO.StreamReader(TempFile.eFilePath_ARC, System.Text.Encoding.Default)
                        readLine1 = sr.ReadLine
                    ElseIf addnum = 2 Then
                        sr = New IO.StreamReader(TempFile.eFilePath_SP, System.Text.Encoding.Default)
                        readLine1 = sr.ReadLine
                    Else
                        Exit Do
                    End If


                End If
                swFile_all.WriteLine(readLine1)
            Loop
        End If

        swFile_all.Close()

    End Sub

    '読み込まれた図形リストをもどに作図を行う
    Public Function DrawGearSketch(ByVal FormMe As Form,
                                   ByVal Param As Gear_ParamClass, ByVal TempFile As Gear_TempFileClass,
                     ByVal startang_rad As Double, ByVal startang_deg As Double,
                     ByVal endang_rad As Double, ByVal endang_deg As Double,
                     ByVal pointArray1() As Gear_Point3DClass, ByVal pointArray2() As Gear_Point3DClass, ByVal linearray1() As Gear_Point3DClass, ByVal linearray2() As Gear_Point3DClass,
                     ByVal arcendpoint1() As Double, ByVal arcendpoint2() As Double, ByVal arcendpoint3() As Double, ByVal arcendpoint4() As Double,
                     ByVal swModel As ModelDoc2, ByVal StartPoint As Gear_Point3DClass) As Integer

        ' Shows the wait cursor while the merged file is read and drawn; DoEvents lets the form
        ' repaint before the long SolidWorks calls. StartPoint serves as both the offset and the
        ' start-point argument of DrawGeo, whose code is returned unchanged.
        Dim sp As New Gear_Point3DClass
        Dim myRetval As Integer

        'カーソルを、動作中を表すものに

        FormMe.Cursor = Cursors.WaitCursor
        Application.DoEvents()

        myRetval = DrawGeo(ReadEntList(TempFile.eFilePath_ALL), swModel, StartPoint, Param.RoundInt, Param,
                StartPoint)

        'カーソルを、元の画像に戻す
        FormMe.Cursor = Cursors.Default
        Application.DoEvents()
        DrawGearSketch = myRetval

    End Function

    '各要素を描画する関数
    Public Function DrawGeo(ByVal LineArray() As String, ByVal swModel As ModelDoc2, ByVal sp As Gear_Point3DClass, ByVal RoundInt As Integer,
                            ByVal Param As Gear_ParamClass, ByVal StartPoint As Gear_Point3DClass) As Integer
        ' Parses the rows with SetElement and draws them into the active sketch, or into a new
        ' sketch when none is active. Every point is offset by sp (mm) and converted to metres. It
        ' returns 0 after drawing or for a Nothing list, −2 when the active sketch already holds
        ' segments, and −1 when no sketch is active at drawing time.
        Dim p2 As New Gear_Point3DClass
        Dim i As Integer
        Dim ArcPoint As New Gear_Point3DClass
        Dim ArcSType As Short
        Dim swSketchManager As SketchManager
        Dim newSeg As SketchSegment
        Dim swSketch As Sketch

        Dim GeoSetRet() As Gear_GeoSetClass

        Dim SSegCount As Integer = -1
        Dim SSeg() As SketchSegment = Nothing

        Dim RetCode As Integer = 0
        '各要素の図形を取得
        If Not LineArray Is Nothing Then

            GeoSetRet = SetElement(LineArray, RoundInt)

            swSketchManager = swModel.SketchManager

            '作図面が設定されていなければ、スケッチを作成する
            If swSketchManager.ActiveSketch Is Nothing Then
                ' If InsertSketch2 leaves no active sketch, the first pass of the loop below
                ' returns −1.
                swModel.InsertSketch2(True)
                swSketch = swModel.GetActiveSketch()
            Else
                '現在のスケッチ面内に既存の作図がないことを確認する
                If CheckSketch(swModel) = False Then
                    MessageBox.Show("スケッチ内に既存要素があるため作図は中止します", "標準平歯車作成ツール", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, MessageBoxOptions.DefaultDesktopOnly)
                    RetCode = -2
                    DrawGeo = RetCode
                    Exit Function

                End If
            End If
            ' SetAddToDB(True) adds entities straight to the sketch without snapping or automatic
            ' relations, so points stay at the computed coordinates. It is switched off again
            ' after the loop.
            swModel.SetAddToDB(True)

            '各作図要素について作図処理を行う (defined EntityType indicate following integer number such like entityLine is 1, entityArc = 2  )
            DrawPitchCir(swModel, Param.d, StartPoint)

            For i = 0 To UBound(GeoSetRet)
                Dim EntityType As Integer
                Dim SpLineArray() As Gear_Point3DClass
                Dim SegStartPoint As Gear_Point3DClass
                Dim SegEndPoint As Gear_Point3DClass
                Dim arrayNum As Integer
                Dim swSketchSPArray As Object
                Dim myIndex As Integer

                EntityType = GeoSetRet(i).EntityType
                'EntityTypeは、現状直線、円弧、Y軸ミラー直線、Y軸ミラー円弧、また応用で3次曲線がセットされる値が異なる場合がある。
                SpLineArray = Nothing
                SegStartPoint = New Gear_Point3DClass
                SegEndPoint = New Gear_Point3DClass

                ' The sketch is fetched again for every element. If none is active, drawing stops
                ' with −1, and the elements already made remain.
                swSketch = swModel.GetActiveSketch()
                If swSketch Is Nothing Then
                    MessageBox.Show("平面が選択されていません", "標準平歯車作成ツール", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, MessageBoxOptions.DefaultDesktopOnly)
                    RetCode = -1
                    Return RetCode
                End If

                Select Case EntityType
                    Case 1
                        ' Line ends get the sp offset in mm and are then scaled to metres; for
                        ' example, sp = (10, 0) with a start x of 17.5 gives 0.0275 m.
                        SegStartPoint.x = (sp.x + GeoSetRet(i).StartPoint.x) * Tol1
                        SegStartPoint.y = (sp.y + GeoSetRet(i).StartPoint.y) * Tol1
                        SegEndPoint.x = (sp.x + GeoSetRet(i).EndPoint.x) * Tol1
                        SegEndPoint.y = (sp.y + GeoSetRet(i).EndPoint.y) * Tol1


                        swSketchSPArray = swSketch.GetSketchPoints()
                        newSeg = swSketchManager.CreateLine(SegStartPoint.x, SegStartPoint.y, 0, SegEndPoint.x, SegEndPoint.y, 0)
                        SSegCount += 1
                        ReDim Preserve SSeg(SSegCount)
                        SSeg(SSegCount) = newSeg
                        swSketch = swModel.GetActiveSketch()
                        swSketchSPArray = swSketch.GetSketchPoints()
                        Dim SktLine As SketchLine = newSeg

                    Case 2
                        swSketchSPArray = swSketch.GetSketchPoints()


                        ' The arc center, start and end get the same sp offset. The mid point from
                        ' SetArc2 is not used here.
                        ArcPoint.x = sp.x + GeoSetRet(i).CenterPoint.x
                        ArcPoint.y = sp.y + GeoSetRet(i).CenterPoint.y

                        SegStartPoint.x = sp.x + GeoSetRet(i).StartPoint.x
                        SegStartPoint.y = sp.y + GeoSetRet(i).StartPoint.y

                        SegEndPoint.x = sp.x + GeoSetRet(i).EndPoint.x
                        SegEndPoint.y = sp.y + GeoSetRet(i).EndPoint.y

                        '上のケースはfor文内で一定だが、動作しているためコードはひとつに保つ
                        ArcSType = 1


                        ' Direction 1 draws counter-clockwise from start to end, matching the
                        ' angle order that CalcGear and CopyElement write using SetArcAng with rot
                        ' 1.
                        newSeg = swSketchManager.CreateArc(ArcPoint.x * Tol1, ArcPoint.y * Tol1, 0,
                                                   SegStartPoint.x * Tol1, SegStartPoint.y * Tol1, 0,
                                                   SegEndPoint.x * Tol1, SegEndPoint.y * Tol1, 0,
                                                   ArcSType)


                        '作った線分をスケッチ内部に差し込む
                        SSegCount += 1
                        ReDim Preserve SSeg(SSegCount)
                        SSeg(SSegCount) = newSeg

                        swSketch = swModel.GetActiveSketch()

                        swSketchSPArray = swSketch.GetSketchPoints()

                    Case 3

                        swSketchSPArray = swSketch.GetSketchPoints()

                        ' n is the count from the BSPLINE header, so SpLineArray gets exactly n
                        ' points.
                        arrayNum = GeoSetRet(i).n

                        ReDim Preserve SpLineArray(arrayNum - 1)

                        For myIndex = 0 To arrayNum - 1
                            SpLineArray(myIndex) = GeoSetRet(i).SplinePoint(myIndex)
                        Next

                        ' Make2DsketchSpline adds sp itself, so the raw mm points are passed in.
                        newSeg = Make2DsketchSpline(SpLineArray, swModel, swSketchManager, sp)
                        SSegCount += 1
                        ReDim Preserve SSeg(SSegCount)
                        SSeg(SSegCount) = newSeg

                        swSketch = swModel.GetActiveSketch()
                        swSketchSPArray = swSketch.GetSketchPoints()

                        SegStartPoint.x = SpLineArray(0).x * Tol1
                        SegStartPoint.y = SpLineArray(0).y * Tol1
                        SegEndPoint.x = SpLineArray(UBound(SpLineArray)).x * Tol1
                        SegEndPoint.y = SpLineArray(UBound(SpLineArray)).y * Tol1

                End Select


            Next
            swModel.SetAddToDB(False)
        End If
        DrawGeo = RetCode

    End Function


    ''' <summary>
    ''' Draws the pitch circle as construction geometry centred on sp. Here r is a diameter (DrawGeo
    ''' passes Param.d) and is halved for the radius point; d = 40 puts that point 20 mm to the
    ''' right of sp.
    ''' </summary>
    Public Function DrawPitchCir(ByVal swModel As ModelDoc2, ByVal r As Double, ByVal sp As Gear_Point3DClass) As Integer
        Dim p1 As Gear_Point3DClass
        p1 = New Gear_Point3DClass

        p1.x = sp.x + (0)
        p1.y = sp.y + (0)
        Dim myseg As SketchSegment

        myseg = swModel.SketchManager.CreateCircle(p1.x * Tol1, p1.y * Tol1, 0.0#, (p1.x + r * 0.5) * Tol1, p1.y * Tol1, 0.0#)
        ' With no active sketch no circle is made; DrawGeo then reports the missing plane.
        If myseg IsNot Nothing Then myseg.ConstructionGeometry = True

        DrawPitchCir = 0

    End Function

    ''' <summary>
    ''' Returns True when the active sketch has no segments, or when reading them throws, as with no
    ''' active sketch. It returns False when any segment exists.
    ''' </summary>
    Public Function CheckSketch(ByVal swModel As ModelDoc2) As Boolean
        Dim mySketch As Sketch
        mySketch = swModel.GetActiveSketch()

        Try
            If mySketch.GetSketchSegments Is Nothing Then
                CheckSketch = True
            Else
                CheckSketch = False
            End If
        Catch ex As Exception
            CheckSketch = True
        End Try


    End Function

    '円弧のXZ座標を元に他の値を求める
    Public Function SetElement(ByVal LineArray() As String, ByVal Roundint As Integer) As Gear_GeoSetClass()
        ' Turns the text rows into Gear_GeoSetClass elements. LINE becomes two rounded points
        ' (type 1). ARC becomes a center plus start, end and mid points from its radius and degree
        ' angles (type 2). BSPLINE becomes the n x,y rows that follow it (type 3). Rows of any
        ' other kind are skipped, and the result is Nothing when no element is found.
        Dim tp() As String
        Dim EntityType As String
        Dim tempPoint1 As New Gear_Point3DClass
        Dim tempPoint2 As New Gear_Point3DClass
        Dim tempPoint3 As New Gear_Point3DClass
        ' One CenterPoint object is reused for every ARC row. SetArc2 copies it into a new point,
        ' so later rows do not alter earlier elements.
        Dim CenterPoint As New Gear_Point3DClass

        Dim ArcStartAng As Double
        Dim ArcEndAng As Double
        Dim ArcRadius As Double

        '僕曲線を取得するための、配列
        Dim pxArray() As Double
        Dim pyArray() As Double

        '求めたスケッチManagerで作成する円弧に渡す値をセットする変数と、スケッチの中心座標(原点)
        Dim arc2d(5) As Double 'x,y,r,startAngle,endAngle,rot


        Dim row As Integer
        Dim RetGeoArray() As Gear_GeoSetClass
        Dim GeoMain As Integer
        Dim GeoSub As Integer
        Dim SplineLength As Integer

        RetGeoArray = Nothing
        GeoMain = -1
        GeoSub = -1

        For row = 0 To UBound(LineArray)

            tp = Split(LineArray(row), ",")

            EntityType = tp(0)


            Select Case EntityType
                Case "LINE"

                    ' Rounding to RoundInt (6) decimals removes tiny floating differences; for
                    ' example, 17.4999996 and 17.5000004 both become 17.5.
                    Dim LineStX As Double = Math.Round(Val(Trim(tp(1))), Roundint, MidpointRounding.AwayFromZero)
                    Dim LineStY As Double = Val(Trim(tp(2)))
                    LineStY = Math.Round(LineStY, Roundint, MidpointRounding.AwayFromZero)
                    tempPoint1 = SetPoint3DClass(LineStX, LineStY, 0)

                    Dim LineEnX As Double = Math.Round(Val(Trim(tp(3))), Roundint, MidpointRounding.AwayFromZero)
                    Dim LineEnY As Double = Val(Trim(tp(4)))
                    LineEnY = Math.Round(LineEnY, Roundint, MidpointRounding.AwayFromZero)

                    tempPoint2 = SetPoint3DClass(LineEnX, LineEnY, 0)

                    GeoMain = GeoMain + 1
                    ReDim Preserve RetGeoArray(GeoMain)
                    RetGeoArray(GeoMain) = SetLine(tempPoint1, tempPoint2)

                Case "ARC"
                    CenterPoint.x = Val(Trim(tp(1)))
                    CenterPoint.y = Val(Trim(tp(2)))
                    ArcRadius = Val(Trim(tp(3)))
                    ArcStartAng = Val(Trim(tp(4)))
                    ArcEndAng = Val(Trim(tp(5)))

                    ' Passing False keeps the points in mm; DrawGeo converts them later.
                    arc2d = GetArcPoint2(CenterPoint, ArcRadius, ArcStartAng, ArcEndAng, False)

                    GeoMain = GeoMain + 1
                    ReDim Preserve RetGeoArray(GeoMain)
                    RetGeoArray(GeoMain) = SetArc2(CenterPoint, arc2d, Roundint)

                Case "BSPLINE"

                    SplineLength = Val(Trim(tp(1)))

                    ' The arrays are reused across splines. SetSpline copies their values into new
                    ' points before the next header overwrites them.
                    ReDim Preserve pxArray(SplineLength - 1)
                    ReDim Preserve pyArray(SplineLength - 1)


                    For GeoSub = 0 To SplineLength - 1
                        ' Advancing the For counter inside the body makes the outer loop resume
                        ' after the consumed coordinate rows. A header promising more rows than
                        ' follow would index past the end.
                        row = row + 1
                        tp = Split(LineArray(row), ",")
                        pxArray(GeoSub) = Val(Trim(tp(0)))
                        pyArray(GeoSub) = Val(Trim(tp(1)))
                        '配列設定
                    Next

                    GeoMain = GeoMain + 1
                    ReDim Preserve RetGeoArray(GeoMain)
                    RetGeoArray(GeoMain) = SetSpline(pxArray, pyArray, SplineLength, Roundint)
            End Select

        Next

        SetElement = RetGeoArray

    End Function

    '2D 3次曲線の描写を行う関数は、切り分けたほうがいいと判断した
    Public Function Make2DsketchSpline(ByVal PointArray() As Gear_Point3DClass, ByVal swModel As ModelDoc2, ByVal swSketchManager As SketchManager, ByVal sp As Gear_Point3DClass) As SketchSegment
        ' Packs the points as x, y, z triples in metres, adding sp to x and y; 10 points give a
        ' 30-Double array. It returns Nothing for an empty array, otherwise whatever CreateSpline
        ' returns.
        Dim SplineData() As Double = Nothing
        Dim myIndex As Integer
        Dim newSeg As SketchSegment = Nothing

        For myIndex = 0 To UBound(PointArray)

            ReDim Preserve SplineData(myIndex * 3 + 0)
            SplineData(myIndex * 3 + 0) = (sp.x + PointArray(myIndex).x) * Tol1
            ReDim Preserve SplineData(myIndex * 3 + 1)
            SplineData(myIndex * 3 + 1) = (sp.y + PointArray(myIndex).y) * Tol1
            ReDim Preserve SplineData(myIndex * 3 + 2)
            SplineData(myIndex * 3 + 2) = PointArray(myIndex).z * Tol1
        Next

        If Not SplineData Is Nothing Then
            newSeg = swSketchManager.CreateSpline(SplineData)
        End If

        Make2DsketchSpline = newSeg

    End Function


    '指定された中心座標、半径で指定の開始終了角から結ばれる円弧の始点、終点、中間点の座標をセットする
    Public Function GetArcPoint2(ByVal cp As Gear_Point3DClass, ByVal ArcRad As Double, ByVal startAng As Double,
                            ByVal endAng As Double, ByVal mFlag As Boolean) As Double()
        ' Converts an arc given by center, radius and degree angles into arcP = {sx, sy, ex, ey,
        ' mx, my}, with the mid point at the average angle. mFlag True scales the result to
        ' metres. For example, center (0, 0), radius 22, from 80° to 100° gives start (3.820,
        ' 21.666), end (−3.820, 21.666) and mid (0, 22).
        Dim startAngRad As Double
        Dim endAngRad As Double
        Dim midAngRad As Double
        Dim arcP(5) As Double
        Dim retMul As Double
        Dim p1 As New Gear_Point3DClass
        Dim p2 As New Gear_Point3DClass

        startAngRad = deg2rad(startAng)
        endAngRad = deg2rad(endAng)
        midAngRad = (endAngRad + startAngRad) / 2

        If mFlag = True Then
            retMul = Tol1
        Else
            retMul = 1
        End If

        arcP(0) = (cp.x + ArcRad * (Math.Cos(startAngRad))) * retMul
        arcP(1) = (cp.y + ArcRad * (Math.Sin(startAngRad))) * retMul
        arcP(2) = (cp.x + ArcRad * (Math.Cos(endAngRad))) * retMul
        arcP(3) = (cp.y + ArcRad * (Math.Sin(endAngRad))) * retMul
        arcP(4) = (cp.x + ArcRad * (Math.Cos(midAngRad))) * retMul
        arcP(5) = (cp.y + ArcRad * (Math.Sin(midAngRad))) * retMul

        Return arcP


    End Function


    '円弧の中心点、始点、終点、中間点の座標を返す関数
    Public Function SetArc2(ByVal cpt As Gear_Point3DClass, ByVal arcp() As Double, ByVal RoundInt As Integer) As Gear_GeoSetClass
        ' Builds a type 2 element: start and end rounded to RoundInt decimals, the mid point left
        ' unrounded, and the center copied into a new point.
        Dim ArcPoint As New Gear_GeoSetClass
        Dim stpoint As New Gear_Point3DClass
        Dim endpoint As New Gear_Point3DClass
        Dim midpoint As New Gear_Point3DClass
        Dim cp As New Gear_Point3DClass

        stpoint.x = Math.Round(arcp(0), RoundInt, MidpointRounding.AwayFromZero)
        stpoint.y = Math.Round(arcp(1), RoundInt, MidpointRounding.AwayFromZero)

        ArcPoint.StartPoint = stpoint

        endpoint.x = Math.Round(arcp(2), RoundInt, MidpointRounding.AwayFromZero)
        endpoint.y = Math.Round(arcp(3), RoundInt, MidpointRounding.AwayFromZero)

        ArcPoint.EndPoint = endpoint

        midpoint.x = arcp(4)
        midpoint.y = arcp(5)

        ArcPoint.MidPoint = midpoint

        cp.x = cpt.x
        cp.y = cpt.y

        ArcPoint.CenterPoint = cp

        ArcPoint.EntityType = 2

        Return ArcPoint

    End Function

    ''' <summary>
    ''' Builds a type 3 element with n rounded spline points, a rounded start point and an unrounded
    ''' end point. SplinePoint must hold at least n entries.
    ''' </summary>
    Public Function SetSpline(ByVal pxarray() As Double, ByVal pyarray() As Double, ByVal n As Integer, ByVal RoundInt As Integer) As Gear_GeoSetClass
        Dim retPoint As New Gear_GeoSetClass
        Dim i As Integer

        Dim tempPoint As New Gear_Point3DClass


        For i = 0 To n - 1
            tempPoint = Gear_Module.SetPoint3DClass(Math.Round(pxarray(i), RoundInt, MidpointRounding.AwayFromZero), Math.Round(pyarray(i), RoundInt, MidpointRounding.AwayFromZero), 0)
            retPoint.SplinePoint(i) = tempPoint

        Next

        '開始座標

        tempPoint = Gear_Module.SetPoint3DClass(Math.Round(pxarray(0), RoundInt, MidpointRounding.AwayFromZero), Math.Round(pyarray(0), RoundInt, MidpointRounding.AwayFromZero), 0)
        retPoint.StartPoint = tempPoint

        '終了座標

        tempPoint = Gear_Module.SetPoint3DClass(pxarray(n - 1), pyarray(n - 1), 0)
        retPoint.EndPoint = tempPoint

        '要素数

        retPoint.n = n

        retPoint.EntityType = 3

        Return retPoint
    End Function


    '直線要素を設定する
    Public Function SetLine(ByVal spt As Gear_Point3DClass, ByVal ept As Gear_Point3DClass) As Gear_GeoSetClass
        ' Type 1 element; only the start and end points are set.
        Dim lSet As New Gear_GeoSetClass

        lSet.StartPoint = spt
        lSet.EndPoint = ept

        '直線時点では中心点、中点の必要は無い

        lSet.EntityType = 1

        Return lSet

    End Function


    '歯形の各要素を歯数分回転し、一時ファイルに書き込む
    Public Sub CopyElement(ByVal Param As Gear_ParamClass, ByVal TempFile As Gear_TempFileClass,
                     ByVal startang_rad As Double, ByVal startang_deg As Double,
                     ByVal endang_rad As Double, ByVal endang_deg As Double,
                     ByVal pointArray1() As Gear_Point3DClass, ByVal pointArray2() As Gear_Point3DClass, ByVal linearray1() As Gear_Point3DClass, ByVal linearray2() As Gear_Point3DClass,
                     ByVal arcendpoint1() As Double, ByVal arcendpoint2() As Double, ByVal arcendpoint3() As Double, ByVal arcendpoint4() As Double)
        ' Writes the other z − 1 teeth by rotating the first tooth's geometry: tooth k (1..z−1) is
        ' the original turned counter-clockwise by k pitch angles. Splines go to the SP writer,
        ' radial lines (calType 0 only) to the line writer, and tip and root arcs to the arc
        ' writer as center, radius and degree angles. The angle parameters are ByVal and reused as
        ' scratch, so the caller's values do not change.
        Dim i As Integer
        Dim n As Integer
        Dim myTheta As Double
        Dim myLineStr As String
        Dim cp As New Gear_Point3DClass
        Dim arcStartPoint As New Gear_Point3DClass
        Dim arcEndPoint As New Gear_Point3DClass

        Dim tempPoint As New Gear_Point3DClass

        ' tempPoint stays at (0, 0) and is the center of every arc written here.
        tempPoint.x = 0
        tempPoint.y = 0

        Dim p1 As Gear_Point3DClass
        Dim p2 As Gear_Point3DClass

        '歯先円(da)の座標を回転し、割り出し、ファイルに書く
        '要素数のデータを書き込む
        'ここは歯数設定によって変化する
        For i = 1 To Param.z - 1

            ' With z = 20 the angle is 18° × i, so the loop covers 18° through 342°.
            myTheta = Param.pitchang_rad * i

            ' Each header states lop (10) and is followed by exactly lop rows.
            myLineStr = "BSPLINE," + Param.lop.ToString

            TempFile.swFile_SP.WriteLine(myLineStr)

            For n = 0 To Param.lop - 1
                'ピッチ円に渡る要素1を作図する
                cp = RotatePoint(pointArray1(n).x, pointArray1(n).y, myTheta)
                myLineStr = cp.x.ToString + "," + cp.y.ToString
                TempFile.swFile_SP.WriteLine(myLineStr)
            Next

            myLineStr = "BSPLINE," + Param.lop.ToString
            TempFile.swFile_SP.WriteLine(myLineStr)

            For n = 0 To Param.lop - 1
                cp = RotatePoint(pointArray2(n).x, pointArray2(n).y, myTheta)
                myLineStr = cp.x.ToString + "," + cp.y.ToString
                TempFile.swFile_SP.WriteLine(myLineStr)
            Next


        Next


        '次に、歯先、歯底の直線を作図する


        If Param.calType = 0 Then

            ' This loop runs i = 2..z with (i − 1) pitches, the same z − 1 rotations as the spline
            ' loop.
            For i = 2 To Param.z
                myTheta = Param.pitchang_rad * (i - 1)

                p1 = RotatePoint(linearray1(0).x, linearray1(0).y, myTheta)
                p2 = RotatePoint(linearray1(1).x, linearray1(1).y, myTheta)

                myLineStr = "LINE," + p1.x.ToString() + "," + p1.y.ToString() + "," + p2.x.ToString() + "," + p2.y.ToString()

                TempFile.swFile_Line.WriteLine(myLineStr)

                p1 = RotatePoint(linearray2(0).x, linearray2(0).y, myTheta)
                p2 = RotatePoint(linearray2(1).x, linearray2(1).y, myTheta)

                myLineStr = "LINE," + p1.x.ToString() + "," + p1.y.ToString() + "," + p2.x.ToString() + "," + p2.y.ToString()

                TempFile.swFile_Line.WriteLine(myLineStr)

            Next


        End If

        For i = 2 To Param.z

            myTheta = Param.pitchang_rad * (i - 1)

            arcStartPoint.x = arcendpoint1(0)
            arcStartPoint.y = arcendpoint1(1)
            arcEndPoint.x = arcendpoint2(0)
            arcEndPoint.y = arcendpoint2(1)

            p1 = RotatePoint(arcendpoint1(0), arcendpoint1(1), myTheta)
            p2 = RotatePoint(arcendpoint2(0), arcendpoint2(1), myTheta)

            ' The angles are taken after rotating, so SetArcAng returns them already in 0..2π for
            ' this tooth.
            Dim p3 As Gear_ArcAngClass = SetArcAng(p1, p2, tempPoint, 1)

            startang_rad = p3.startAng
            startang_deg = Gear_Module.rad2deg(startang_rad)
            endang_rad = p3.endAng
            endang_deg = Gear_Module.rad2deg(endang_rad)

            ' The arc row keeps only the center, radius and angles; SetElement rebuilds the end
            ' points from them.
            myLineStr = "ARC," + tempPoint.x.ToString + "," + tempPoint.y.ToString + "," + (Param.da / 2).ToString() + "," + startang_deg.ToString() + "," + endang_deg.ToString()
            TempFile.swFile_ARC.WriteLine(myLineStr)
        Next


        '最後に歯底の円を作図する(恐らく歯厚によらず)

        For i = 2 To Param.z

            myTheta = Param.pitchang_rad * (i - 1)

            ' The root arc runs from the previous tooth's mirrored flank to this tooth's first
            ' flank, both at their root ends.
            p1 = RotatePoint(arcendpoint3(0), arcendpoint3(1), myTheta)
            p2 = RotatePoint(arcendpoint4(0), arcendpoint4(1), myTheta)

            myLineStr = "ARC," + p1.x.ToString() + "," + p1.y.ToString() + "," + p2.x.ToString() + "," + p2.y.ToString()

            Dim p3 As Gear_ArcAngClass = SetArcAng(p1, p2, tempPoint, 1)

            startang_rad = p3.startAng
            startang_deg = Gear_Module.rad2deg(startang_rad)
            endang_rad = p3.endAng
            endang_deg = Gear_Module.rad2deg(endang_rad)


            myLineStr = "ARC," + tempPoint.x.ToString + "," + tempPoint.y.ToString + "," + (Param.df / 2).ToString() + "," + startang_deg.ToString() + "," + endang_deg.ToString()
            TempFile.swFile_ARC.WriteLine(myLineStr)

        Next


    End Sub


    ''' <summary>
    ''' Computes the first tooth, centred on the +x axis. Flank 1 is lop involute points rotated by
    ''' −(inv a + sang/2), and flank 2 is its mirror. It adds the tip arc between their tip ends,
    ''' the root arc from the neighbouring tooth to flank 1, and for calType 0 radial lines from the
    ''' root to the base circle. It writes these and the log rows, then returns a 12-slot array that
    ''' MakeGear reads by index, or Nothing when the flanks cross.
    ''' </summary>
    Public Function CalcGear(ByVal Param As Gear_ParamClass, ByVal TempFile As Gear_TempFileClass) As Object
        Dim r As Double
        Dim TheFaiBuf(3) As Double
        Dim theta_rad As Double
        Dim theta_deg As Double
        Dim fai_rad As Double
        Dim fai_deg As Double
        Dim rollAng As Double
        Dim rollAng_deg As Double
        Dim endTheta As Double
        Dim EndStartTheta As Double
        Dim pointArray1() As Gear_Point3DClass
        Dim pointArray2() As Gear_Point3DClass
        Dim p1 As New Gear_Point3DClass
        Dim p2 As New Gear_Point3DClass
        Dim cp As New Gear_Point3DClass
        Dim myLineStr As String
        Dim i As Integer

        Dim startpx As Double
        Dim startpy As Double
        Dim endpx As Double
        Dim endpy As Double
        Dim arcendpoint1(1) As Double
        Dim arcendpoint2(1) As Double
        Dim arcendpoint3(1) As Double
        Dim arcendpoint4(1) As Double

        Dim ArcAng As New Gear_ArcAngClass

        Dim startang_rad As Double
        Dim startang_deg As Double
        Dim endang_rad As Double
        Dim endang_deg As Double

        Dim calcpArray1(1) As Gear_Point3DClass
        Dim calcpArray2(1) As Gear_Point3DClass

        Dim RetObj(11) As Object

        Dim StartPoint As New Gear_Point3DClass

        ' Each "BSPLINE,n" header must be followed by exactly n "x,y" rows, because SetElement
        ' reads the count and consumes that many rows.
        myLineStr = "BSPLINE," + Param.lop.ToString
        TempFile.swFile_SP.WriteLine(myLineStr)

        StartPoint.x = 0
        StartPoint.y = 0


        '歯底円歯曲線の座標計算
        r = Param.d / 2
        ' This logs the pitch-circle point as a check; the next line recomputes the same values
        ' for use.
        LogWrite1(r, Param.rg, TempFile.swFile_Log, "基準ピッチ円半径")

        TheFaiBuf = GetTheta_fai(r, Param.rg)

        fai_rad = TheFaiBuf(2)
        fai_deg = TheFaiBuf(3)

        ' Rotating by −EndStartTheta puts flank 1 on the pitch circle at −sang/2, because the
        ' involute's polar angle there is inv a, and inv a − (inv a + sang/2) = −sang/2. In the
        ' worked example, 0.014904 + 0.07854 = 0.09344 rad, logged as 5.354°.
        EndStartTheta = fai_rad + Param.sang_rad / 2

        endTheta = rad2deg(EndStartTheta)
        TempFile.swFile_Log.WriteLine("回転角度," + endTheta.ToString)

        ReDim pointArray1(Param.lop - 1)

        If Param.calType = 0 Then
            ' For calType 0 the first point is where the involute starts, on the base circle.
            cp = RotatePoint(Param.rg, 0, EndStartTheta * -1)
        Else
            ' The flank's involute reaches the root circle at the polar angle inv θ there.
            cp = RotatePoint(Param.df * 0.5, 0, GetTheta_fai(Param.df * 0.5, Param.rg)(2) - EndStartTheta)
        End If

        pointArray1(0) = SetPoint3DClass(cp.x, cp.y, 0)

        myLineStr = pointArray1(0).x.ToString() + "," + pointArray1(0).y.ToString()
        TempFile.swFile_SP.WriteLine(myLineStr)
        TempFile.swFile_Log.WriteLine("半径," + Param.rg.ToString() + ",角度,0.0")


        r = Param.da / 2
        LogWrite1(r, Param.rg, TempFile.swFile_Log, "歯先円半径")

        ' Radii step by pitch_r from the start circle. The last one is set to da/2 directly, which
        ' equals the stepped value but carries no rounding drift. In the worked example the radii
        ' run 18.794, 19.150, and so on up to 22.0.
        For i = 1 To Param.lop - 1
            If i = Param.lop - 1 Then
                r = Param.da / 2
            Else
                If Param.calType = 0 Then
                    r = Param.rg + (Param.pitch_r * i)
                Else
                    r = Param.df * 0.5 + (Param.pitch_r * i)

                End If
            End If

            ' atan(sqrt(r² − rg²) / rg) is the pressure angle at radius r. rollAng = theta + (tan
            ' theta − theta) equals tan theta, the roll angle of the involute point at that
            ' radius, and that point's polar angle is inv theta. r must not be below rg, or Sqrt
            ' gives NaN.
            theta_rad = Math.Atan(Math.Sqrt(r ^ 2 - Param.rg ^ 2) / Param.rg)
            theta_deg = rad2deg(theta_rad)
            fai_rad = Math.Tan(theta_rad) - theta_rad
            fai_deg = rad2deg(fai_rad)
            rollAng = theta_rad + fai_rad
            rollAng_deg = rad2deg(rollAng)

            TempFile.swFile_Log.WriteLine("半径," + r.ToString + ",角度," + theta_deg.ToString + "," + fai_deg.ToString + "," + rollAng_deg.ToString)
            endpx = Param.rg * (Math.Cos(rollAng) + rollAng * Math.Sin(rollAng))
            endpy = Param.rg * (Math.Sin(rollAng) - rollAng * Math.Cos(rollAng))
            ' The rotation places the point on flank 1. At the worked example's tip, inv θ is
            ' 0.06187, so the polar angle is 0.06187 − 0.09344 = −0.0316 rad, just below the
            ' x-axis.
            cp = RotatePoint(endpx, endpy, EndStartTheta * -1)

            endpx = cp.x
            endpy = cp.y

            pointArray1(i) = SetPoint3DClass(endpx, endpy, 0)

            pointArray1(i) = SetPoint3DClass(endpx, endpy, 0)

            myLineStr = endpx.ToString() + "," + endpy.ToString()
            TempFile.swFile_SP.WriteLine(myLineStr)
        Next

        ReDim pointArray2(Param.lop - 1)
        myLineStr = "BSPLINE," + Param.lop.ToString
        TempFile.swFile_SP.WriteLine(myLineStr)

        ' Flank 2 is flank 1 reflected across the x-axis point by point, written as the second
        ' BSPLINE block.
        For i = 0 To Param.lop - 1
            endpx = pointArray1(i).x
            endpy = pointArray1(i).y

            cp = YmirrPoint(endpx, endpy)

            endpx = cp.x
            endpy = cp.y

            pointArray2(i) = SetPoint3DClass(endpx, endpy, 0)


            myLineStr = endpx.ToString() + "," + endpy.ToString()
            TempFile.swFile_SP.WriteLine(myLineStr)

        Next

        ' Flank 1 rises toward the x-axis as the radius grows. If its tip point lies above flank
        ' 2's, the flanks have crossed and Nothing tells MakeGear to stop. In the worked example
        ' the tip y values are about −0.69 and +0.69.
        If pointArray1(Param.lop - 1).y > pointArray2(Param.lop - 1).y Then
            Return Nothing
        End If

        p1.x = pointArray1(Param.lop - 1).x
        p1.y = pointArray1(Param.lop - 1).y

        arcendpoint1(0) = pointArray1(Param.lop - 1).x
        arcendpoint1(1) = pointArray1(Param.lop - 1).y

        p2.x = pointArray2(Param.lop - 1).x
        p2.y = pointArray2(Param.lop - 1).y

        arcendpoint2(0) = pointArray2(Param.lop - 1).x
        arcendpoint2(1) = pointArray2(Param.lop - 1).y

        ' The tip arc goes counter-clockwise from flank 1's end at 6.2516 rad to flank 2's at
        ' 0.0316 rad. SetArcAng's wrap case gives the small sweep of 0.0632 rad across the x-axis.
        ArcAng = SetArcAng(p1, p2, StartPoint, 1)

        startang_rad = ArcAng.startAng
        startang_deg = rad2deg(startang_rad)
        endang_rad = ArcAng.endAng
        endang_deg = rad2deg(endang_rad)



        myLineStr = "ARC," + StartPoint.x.ToString + "," + StartPoint.y.ToString + "," + (Param.da / 2).ToString() + "," + startang_deg.ToString() + "," + endang_deg.ToString()
        TempFile.swFile_ARC.WriteLine(myLineStr)

        startpx = pointArray2(0).x
        startpy = pointArray2(0).y

        ' Turning flank 2's root end back one pitch gives the neighbouring tooth's matching end,
        ' which is where the root arc starts.
        cp = RotatePoint(startpx, startpy, Param.pitchang_rad * -1)

        arcendpoint3(0) = cp.x
        arcendpoint3(1) = cp.y

        p1.x = cp.x
        p1.y = cp.y

        p2.x = pointArray1(0).x
        p2.y = pointArray1(0).y

        arcendpoint4(0) = pointArray1(0).x
        arcendpoint4(1) = pointArray1(0).y

        ArcAng = SetArcAng(p1, p2, StartPoint, 1)

        ' These overwrite the tip-arc angles, so slots 2–5 of the result hold the root arc's
        ' angles.
        startang_rad = ArcAng.startAng
        startang_deg = rad2deg(startang_rad)
        endang_rad = ArcAng.endAng
        endang_deg = rad2deg(endang_rad)

        ' Only the angles of the two root-arc ends are kept, and SetElement places the ends on
        ' radius df/2. For calType 0, flank 1 starts on the base circle, so the radial lines below
        ' join those ends to the flanks.
        myLineStr = "ARC," + StartPoint.x.ToString + "," + StartPoint.y.ToString + "," + (Param.df / 2).ToString() + "," + startang_deg.ToString() + "," + endang_deg.ToString()
        TempFile.swFile_ARC.WriteLine(myLineStr)

        '配列に歯底円ASTARTポイントを設定する


        If Param.calType = 0 Then
            ' This is a radial line from the root circle to flank 1's start on the base circle,
            ' both at angle −EndStartTheta. The second line is its mirror at +EndStartTheta.
            cp = RotatePoint(Param.df / 2, 0, EndStartTheta * -1)
            calcpArray1(0) = cp
            calcpArray1(1) = pointArray1(0)

            myLineStr = "LINE," + cp.x.ToString() + "," + cp.y.ToString() + "," + pointArray1(0).x.ToString() + "," + pointArray1(0).y.ToString
            TempFile.swFile_Line.WriteLine(myLineStr)
            cp = RotatePoint(Param.df / 2, 0, EndStartTheta)
            calcpArray2(0) = cp
            calcpArray2(1) = pointArray2(0)
            myLineStr = "LINE," + cp.x.ToString() + "," + cp.y.ToString() + "," + pointArray2(0).x.ToString() + "," + pointArray2(0).y.ToString
            TempFile.swFile_Line.WriteLine(myLineStr)
        End If

        RetObj(0) = pointArray1
        RetObj(1) = pointArray2
        RetObj(2) = startang_rad
        RetObj(3) = startang_deg
        RetObj(4) = endang_rad
        RetObj(5) = endang_deg
        RetObj(6) = calcpArray1
        RetObj(7) = calcpArray2
        RetObj(8) = arcendpoint1
        RetObj(9) = arcendpoint2
        RetObj(10) = arcendpoint3
        RetObj(11) = arcendpoint4

        Return RetObj

    End Function
    ''' <summary>
    ''' Returns the drawing offset in mm: the X and Y of a sketch point when it is the only selected
    ''' object, otherwise (0, 0). Selection indices are 1-based, and multiplying by 1000 converts
    ''' metres to mm, so an X of 0.05 gives 50.
    ''' </summary>
    Public Function SetStartPoint(ByVal swModel As ModelDoc2) As Gear_Point3DClass

        Dim sp As New Gear_Point3DClass
        sp.x = 0
        sp.y = 0

        Dim swPoint As SketchPoint

        Dim swSelMgr As SelectionMgr = swModel.SelectionManager

        If swSelMgr.GetSelectedObjectCount = 1 Then
            If swSelMgr.GetSelectedObjectType2(1) = swSelectType_e.swSelSKETCHPOINTS Then
                swPoint = swSelMgr.GetSelectedObject5(1)
                sp.x = swPoint.X * 1000
                sp.y = swPoint.Y * 1000

            End If
        End If
        SetStartPoint = sp
    End Function

    ''' <summary>
    ''' Returns True when the file does not exist or can be moved onto its own path. Any exception
    ''' from that move returns False, which makes VariableSet switch to a time-suffixed name.
    ''' </summary>
    Public Function FileWriteCheck(ByVal FilePath As String) As Boolean

        If IO.File.Exists(FilePath) Then

            Try
                IO.File.Move(FilePath, FilePath)
            Catch ex As Exception
                Return False
            End Try

        End If

        Return True


    End Function


End Module
