''' <summary>
''' Holds one spur gear's values: module, tooth count, pressure angle in degrees and radians,
''' extrude option and length, and the derived pitch, tip, root and base diameters, base radius and
''' tooth thickness, plus rack length, pitch and angle pairs, a loop count and case-selection
''' integers, filled and read elsewhere.
''' </summary>
Public Class Gear_ParamClass
    Public m As Double          '入力値：モジュール
    Public z As Integer
    Public a_deg As Double      '入力値：圧力角(degree)
    Public a_rad As Double      '計算値：圧力角(radian)
    Public extrudeFlag As Integer '入力値：押し出し有無(0:なし、1:あり)
    Public extrudeVal As Double '入力値：押し出し長さ

    Public d  As Double         '計算値：基準ピッチ円直径
    Public da As Double         '計算値：歯先円直径
    Public df As Double         '計算値：歯底円直径
    Public db As Double         '計算値：基礎円直径
    Public rg As Double         '計算値：基礎円半径
    Public s As Double          '計算値：基準ピッチ円上の歯厚

    Public dr0 As Double        '計算値：基準ラック長
    Public pitch_r As Double
    Public pitchang_rad As Double
    Public pitchang_deg As Double
    Public sang_rad As Double
    Public sang_deg As Double
    Public lop As Integer
    Public calType As Integer
    '   1.基礎円半径と基準ピッチ円直径はいずれも、歯先円直径と基礎円直径の有効数字小数点以下5位まで一致している時
    '   2.基礎円半径と基準ピッチ円直径がいずれも歯先円半径と基礎円直径の有効数字小数点以下4位まで不一致の時
    '   3.１．２以外
    Public RoundInt As Integer

End Class
