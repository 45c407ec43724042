' Stand-in for SolidWorks.Interop.sldworks. SolidWorks is a CAD host that can't be had here, so
' this keeps plain records: documents with a type and a unit system, planes and the origin to
' select, sketches and the segments drawn into them (lengths in metres), relations, features,
' menus and command groups, and the add-in's callbacks called by name. Only the members TeldaNor
' calls, and the few a host or a test needs to play the user's part.
Imports SolidWorks.Interop.swconst

Namespace SolidWorks.Interop.sldworks

    Public Class SldWorks
        ''' <summary>
        ''' A plain settable string that starts at "32.1.0". In SolidWorks, RevisionNumber is a
        ''' method that reports the running version, so a host or test sets this to act as another
        ''' release.
        ''' </summary>
        Public Property RevisionNumber As String = "32.1.0"
        Public Property ActiveDoc As Object
        Public ReadOnly Menus As New List(Of MenuItem)
        Private callbacks As Object
        Private commandManager As CommandManager
        Private ReadOnly toggles As New Dictionary(Of Integer, Boolean)

        ''' <summary>
        ''' Keeps only the callback object and ignores the module handle and the cookie. A second
        ''' call replaces the first object, so RunCallback reaches only the last add-in registered.
        ''' </summary>
        Public Function SetAddinCallbackInfo(ByVal moduleHandle As Long, ByVal addinCallbacks As Object, ByVal cookie As Integer) As Boolean
            callbacks = addinCallbacks
            Return True
        End Function

        ' Calls an add-in callback by name, as a click on its menu item or button does.
        Public Function RunCallback(ByVal name As String) As Object
            Return CallByName(callbacks, name, CallType.Method)
        End Function

        ''' <summary>
        ''' Ignores the cookie. It makes one CommandManager on the first call and returns that same
        ''' instance afterwards, so tests can read its Groups and SavedGroupData.
        ''' </summary>
        Public Function GetCommandManager(ByVal cookie As Integer) As ICommandManager
            If commandManager Is Nothing Then commandManager = New CommandManager()
            Return commandManager
        End Function

        ''' <summary>
        ''' Ignores position, hint and bitmap file, always appends, and returns the new count rather
        ''' than an identifier from SolidWorks.
        ''' </summary>
        Public Function AddMenuItem3(ByVal docType As Integer, ByVal cookie As Integer, ByVal menuItem As String, ByVal position As Integer,
                                     ByVal menuCallback As String, ByVal menuEnableMethod As String, ByVal hintString As String, ByVal bitmapFile As String) As Integer
            Menus.Add(New MenuItem With {.DocType = docType, .Text = menuItem, .Callback = menuCallback, .EnableMethod = menuEnableMethod})
            Return Menus.Count
        End Function

        ''' <summary>
        ''' Matches on document type and item text alone and ignores the callback argument. It
        ''' removes every match, not only the first.
        ''' </summary>
        Public Function RemoveMenu(ByVal docType As Integer, ByVal menuItemString As String, ByVal callbackFcnAndModule As String) As Boolean
            Return Menus.RemoveAll(Function(m) m.DocType = docType AndAlso m.Text = menuItemString) > 0
        End Function

        Public Function Frame() As Frame
            Return New Frame(Menus)
        End Function

        ''' <summary>
        ''' Only records the flag. Nothing else in this stub reads it, so dimensions never prompt
        ''' for a value here, unlike SolidWorks with swInputDimValOnCreate on.
        ''' </summary>
        Public Sub SetUserPreferenceToggle(ByVal userPreferenceValue As Integer, ByVal onFlag As Boolean)
            toggles(userPreferenceValue) = onFlag
        End Sub

        Public Function NewPart() As ModelDoc2
            ActiveDoc = New ModelDoc2(swDocumentTypes_e.swDocPART)
            Return ActiveDoc
        End Function

        Public Function NewAssembly() As ModelDoc2
            ActiveDoc = New ModelDoc2(swDocumentTypes_e.swDocASSEMBLY)
            Return ActiveDoc
        End Function
    End Class

    ' Text is "item@menu"; an empty item names the menu itself.
    Public Class MenuItem
        Public DocType As Integer
        Public Text As String
        Public Callback As String
        Public EnableMethod As String
    End Class

    Public Class Frame
        Private ReadOnly menus As List(Of MenuItem)

        Friend Sub New(ByVal menus As List(Of MenuItem))
            Me.menus = menus
        End Sub

        Public Function GetSubMenuCount(ByVal docType As Integer, ByVal menuName As String) As Integer
            Return GetSubMenus(docType, menuName).Length
        End Function

        Public Function GetSubMenus(ByVal docType As Integer, ByVal menuName As String) As Object()
            Return menus.Where(Function(m) m.DocType = docType AndAlso m.Text.EndsWith("@" & menuName) AndAlso Not m.Text.StartsWith("@")) _
                        .Select(Function(m) CObj(m.Text.Substring(0, m.Text.LastIndexOf("@"c)))).ToArray()
        End Function
    End Class

    Public Interface ICommandManager
        Function GetGroupDataFromRegistry(ByVal userID As Integer, ByRef iDs As Object) As Boolean
        Function CreateCommandGroup2(ByVal userID As Integer, ByVal title As String, ByVal toolTip As String, ByVal hint As String,
                                     ByVal position As Integer, ByVal ignorePreviousVersion As Boolean, ByRef errors As Integer) As CommandGroup
        Function RemoveCommandGroup(ByVal userID As Integer) As Boolean
    End Interface

    Public Class CommandManager
        Implements ICommandManager

        ' Command IDs of the layouts SolidWorks saved, by group ID.
        Public ReadOnly SavedGroupData As New Dictionary(Of Integer, Integer())
        Public ReadOnly Groups As New Dictionary(Of Integer, CommandGroup)

        Public Function GetGroupDataFromRegistry(ByVal userID As Integer, ByRef iDs As Object) As Boolean Implements ICommandManager.GetGroupDataFromRegistry
            If Not SavedGroupData.ContainsKey(userID) Then Return False
            iDs = SavedGroupData(userID)
            Return True
        End Function

        Public Function CreateCommandGroup2(ByVal userID As Integer, ByVal title As String, ByVal toolTip As String, ByVal hint As String,
                                            ByVal position As Integer, ByVal ignorePreviousVersion As Boolean, ByRef errors As Integer) As CommandGroup Implements ICommandManager.CreateCommandGroup2
            If ignorePreviousVersion Then SavedGroupData.Remove(userID)
            Groups(userID) = New CommandGroup With {.Title = title}
            errors = 0
            Return Groups(userID)
        End Function

        Public Function RemoveCommandGroup(ByVal userID As Integer) As Boolean Implements ICommandManager.RemoveCommandGroup
            Return Groups.Remove(userID)
        End Function
    End Class

    Public Class CommandGroup
        Public Title As String
        Public Property LargeIconList As Object
        Public Property SmallIconList As Object
        Public Property LargeMainIcon As Object
        Public Property SmallMainIcon As Object
        Public Property HasToolbar As Boolean
        Public Property HasMenu As Boolean
        Public Active As Boolean
        Public ReadOnly Items As New List(Of MenuItem)

        Public Function AddCommandItem2(ByVal name As String, ByVal position As Integer, ByVal hintString As String, ByVal toolTip As String, ByVal imageListIndex As Integer,
                                        ByVal callbackFunction As String, ByVal enableMethod As String, ByVal userID As Integer, ByVal menuTBOption As Integer) As Integer
            Items.Add(New MenuItem With {.Text = name, .Callback = callbackFunction, .EnableMethod = enableMethod})
            Return Items.Count - 1
        End Function

        Public Function Activate() As Boolean
            Active = True
            Return True
        End Function
    End Class

    Public Class ModelDoc2
        Private ReadOnly docType As Integer
        Public ReadOnly Features As New List(Of Feature)
        Public ReadOnly Origin As New SketchPoint(Me, 0, 0, 0)
        Public ReadOnly Dimensions As New List(Of Double())
        Friend ReadOnly Selected As New List(Of KeyValuePair(Of Object, Integer))
        Friend ReadOnly Preferences As New Dictionary(Of Integer, Integer) From {
            {swUserPreferenceIntegerValue_e.swUnitSystem, swUnitSystem_e.swUnitSystem_MMGS}}
        Friend ActiveSketch As Sketch

        Public ReadOnly Property Extension As ModelDocExtension
        Public ReadOnly Property SelectionManager As SelectionMgr
        Public ReadOnly Property SketchManager As SketchManager
        Public ReadOnly Property FeatureManager As FeatureManager

        Public Sub New(ByVal docType As Integer)
            Me.docType = docType
            Extension = New ModelDocExtension(Me)
            SelectionManager = New SelectionMgr(Me)
            SketchManager = New SketchManager(Me)
            FeatureManager = New FeatureManager(Me)
            For Each plane In {"Front Plane", "Top Plane", "Right Plane"}
                Features.Add(New Feature(Me, plane, "RefPlane"))
            Next
        End Sub

        Public Shadows Function [GetType]() As Integer
            Return docType
        End Function

        Friend Sub [Select](ByVal item As Object, ByVal type As Integer, ByVal append As Boolean)
            If Not append Then Selected.Clear()
            Selected.Add(New KeyValuePair(Of Object, Integer)(item, type))
        End Sub

        Public Sub ClearSelection2(ByVal all As Boolean)
            Selected.Clear()
        End Sub

        Public Function GetActiveSketch() As Sketch
            Return ActiveSketch
        End Function

        ' Opens a new sketch on the selected plane; with no plane selected, nothing happens.
        Public Sub InsertSketch2(ByVal updateEditRebuild As Boolean)
            ' Unlike SolidWorks, where InsertSketch2 toggles sketch mode and so closes an open
            ' sketch, this only opens one. A call with no plane selected leaves any active sketch
            ' open.
            Dim plane = Selected.FirstOrDefault(Function(s) s.Value = swSelectType_e.swSelDATUMPLANES).Key
            If plane Is Nothing Then Return
            ActiveSketch = New Sketch(Me)
            Features.Add(New Feature(Me, "Sketch" & (Features.Where(Function(f) f.Sketch IsNot Nothing).Count + 1), "ProfileFeature") With {.Sketch = ActiveSketch})
            Selected.Clear()
        End Sub

        ' Opens the selected sketch for editing.
        Public Sub EditSketch()
            Dim feature = Selected.FirstOrDefault(Function(s) s.Value = swSelectType_e.swSelSKETCHES).Key
            If feature IsNot Nothing Then ActiveSketch = CType(feature, Feature).Sketch
        End Sub

        ''' <summary>
        ''' Always returns True and rebuilds nothing.
        ''' </summary>
        Public Function ForceRebuild3(ByVal topOnly As Boolean) As Boolean
            Return True
        End Function

        ''' <summary>
        ''' Does nothing. In SolidWorks, SetAddToDB(True) makes new sketch entities skip grid
        ''' snapping and inferencing, so coordinates here are always taken exactly.
        ''' </summary>
        Public Sub SetAddToDB(ByVal setting As Boolean)
        End Sub

        ' Records the relation with the entities selected now.
        Public Sub SketchAddConstraints(ByVal idStr As String)
            If ActiveSketch IsNot Nothing Then
                ActiveSketch.Relations.Add(New SketchRelation With {.Name = idStr, .Entities = Selected.Select(Function(s) s.Key).ToArray()})
            End If
        End Sub

        ''' <summary>
        ''' Records the given position whatever is selected, and returns that coordinate array
        ''' instead of a dimension object.
        ''' </summary>
        Public Function AddDiameterDimension(ByVal x As Double, ByVal y As Double, ByVal z As Double) As Object
            Dimensions.Add({x, y, z})
            Return Dimensions.Last()
        End Function
    End Class

    Public Class ModelDocExtension
        Private ReadOnly model As ModelDoc2

        Friend Sub New(ByVal model As ModelDoc2)
            Me.model = model
        End Sub

        ' Finds the standard planes (type PLANE) and the origin (Point1@Origin, EXTSKETCHPOINT).
        Public Function SelectByID2(ByVal name As String, ByVal type As String, ByVal x As Double, ByVal y As Double, ByVal z As Double,
                                    ByVal append As Boolean, ByVal mark As Integer, ByVal callout As Object, ByVal selectOption As Integer) As Boolean
            ' Only standard planes by name and the origin are found. Coordinates, mark, callout
            ' and option are ignored, and any other type returns False.
            If type = "PLANE" Then
                Dim plane = model.Features.FirstOrDefault(Function(f) f.Name = name AndAlso f.TypeName = "RefPlane")
                If plane Is Nothing Then Return False
                model.Select(plane, swSelectType_e.swSelDATUMPLANES, append)
                Return True
            ElseIf type = "EXTSKETCHPOINT" AndAlso name = "Point1@Origin" Then
                model.Select(model.Origin, swSelectType_e.swSelEXTSKETCHPOINTS, append)
                Return True
            End If
            Return False
        End Function

        Public Function GetLastFeatureAdded() As Feature
            Return model.Features.Last()
        End Function

        Public Function GetUserPreferenceInteger(ByVal userPreferenceValue As Integer, ByVal userPreferenceOption As Integer) As Integer
            ' The option is ignored. Only swUnitSystem is stored, so asking for any other
            ' preference throws KeyNotFoundException, where SolidWorks returns a value.
            Return model.Preferences(userPreferenceValue)
        End Function
    End Class

    Public Class SelectionMgr
        Private ReadOnly model As ModelDoc2

        Friend Sub New(ByVal model As ModelDoc2)
            Me.model = model
        End Sub

        Public Function GetSelectedObjectCount() As Integer
            Return model.Selected.Count
        End Function

        ' Index counts from 1.
        Public Function GetSelectedObjectType2(ByVal index As Integer) As Integer
            Return model.Selected(index - 1).Value
        End Function

        Public Function GetSelectedObject5(ByVal index As Integer) As Object
            Return model.Selected(index - 1).Key
        End Function
    End Class

    Public Class Feature
        Private ReadOnly model As ModelDoc2
        Public ReadOnly Property Name As String
        Public ReadOnly TypeName As String
        Public Sketch As Sketch
        Public Depth As Double
        Public Reversed As Boolean

        Friend Sub New(ByVal model As ModelDoc2, ByVal name As String, ByVal typeName As String)
            Me.model = model
            Me.Name = name
            Me.TypeName = typeName
        End Sub

        Public Function [Select](ByVal append As Boolean) As Boolean
            model.Select(Me, If(Sketch Is Nothing, swSelectType_e.swSelDATUMPLANES, swSelectType_e.swSelSKETCHES), append)
            Return True
        End Function
    End Class

    Public Class FeatureManager
        Private ReadOnly model As ModelDoc2

        Friend Sub New(ByVal model As ModelDoc2)
            Me.model = model
        End Sub

        ' Extrudes the active sketch by depth d1 (metres), reversed when dir is set, and closes it.
        Public Function FeatureExtrusion2(ByVal sd As Boolean, ByVal flip As Boolean, ByVal dir As Boolean, ByVal t1 As Integer, ByVal t2 As Integer,
                                          ByVal d1 As Double, ByVal d2 As Double, ByVal dchk1 As Boolean, ByVal dchk2 As Boolean,
                                          ByVal ddir1 As Boolean, ByVal ddir2 As Boolean, ByVal dang1 As Double, ByVal dang2 As Double,
                                          ByVal offsetReverse1 As Boolean, ByVal offsetReverse2 As Boolean,
                                          ByVal translateSurface1 As Boolean, ByVal translateSurface2 As Boolean,
                                          ByVal merge As Boolean, ByVal useFeatScope As Boolean, ByVal useAutoSelect As Boolean,
                                          ByVal t0 As Integer, ByVal startOffset As Double, ByVal flipStartOffset As Boolean) As Feature
            ' Only d1 and dir are used; every other argument is ignored. With no active sketch,
            ' Nothing is returned, even when a sketch is selected.
            If model.ActiveSketch Is Nothing Then Return Nothing
            Dim extrusion As New Feature(model, "Boss-Extrude" & (model.Features.Where(Function(f) f.TypeName = "Extrusion").Count + 1), "Extrusion") With
                {.Sketch = model.ActiveSketch, .Depth = d1, .Reversed = dir}
            model.Features.Add(extrusion)
            model.ActiveSketch = Nothing
            Return extrusion
        End Function
    End Class

    Public Class Sketch
        Friend ReadOnly Model As ModelDoc2
        Public ReadOnly Segments As New List(Of SketchSegment)
        Public ReadOnly Points As New List(Of SketchPoint)
        Public ReadOnly Relations As New List(Of SketchRelation)

        Friend Sub New(ByVal model As ModelDoc2)
            Me.Model = model
        End Sub

        ' Nothing for a sketch without segments.
        Public Function GetSketchSegments() As Object
            Return If(Segments.Count = 0, Nothing, Segments.ToArray())
        End Function

        Public Function GetSketchPoints() As Object
            Return If(Points.Count = 0, Nothing, Points.ToArray())
        End Function

        Public Function GetArcCount() As Integer
            Return Segments.OfType(Of SketchArc).Count()
        End Function
    End Class

    Public Class SketchRelation
        Public Name As String
        Public Entities As Object()
    End Class

    Public Class SketchManager
        Private ReadOnly model As ModelDoc2

        Friend Sub New(ByVal model As ModelDoc2)
            Me.model = model
        End Sub

        Public ReadOnly Property ActiveSketch As Sketch
            Get
                Return model.ActiveSketch
            End Get
        End Property

        ' With no active sketch nothing is made, and Nothing is returned.
        Private Function Add(Of T As SketchSegment)(ByVal segment As T) As T
            If model.ActiveSketch Is Nothing Then Return Nothing
            segment.Model = model
            model.ActiveSketch.Segments.Add(segment)
            Return segment
        End Function

        Public Function CreateLine(ByVal x1 As Double, ByVal y1 As Double, ByVal z1 As Double, ByVal x2 As Double, ByVal y2 As Double, ByVal z2 As Double) As SketchSegment
            Return Add(New SketchLine With {.Start = {x1, y1, z1}, .End = {x2, y2, z2}})
        End Function

        ' The radius is the distance from the center to the start point.
        Public Function CreateArc(ByVal xc As Double, ByVal yc As Double, ByVal zc As Double, ByVal xp1 As Double, ByVal yp1 As Double, ByVal zp1 As Double,
                                  ByVal xp2 As Double, ByVal yp2 As Double, ByVal zp2 As Double, ByVal direction As Short) As SketchSegment
            ' The direction argument is ignored, and the end point is not checked against the
            ' radius.
            Return Add(New SketchArc With {.Center = {xc, yc, zc}, .Radius = Math.Sqrt((xp1 - xc) ^ 2 + (yp1 - yc) ^ 2 + (zp1 - zc) ^ 2),
                                           .Start = {xp1, yp1, zp1}, .End = {xp2, yp2, zp2}})
        End Function

        ' A circle is an arc that starts and ends at the given point.
        Public Function CreateCircle(ByVal xc As Double, ByVal yc As Double, ByVal zc As Double, ByVal xp As Double, ByVal yp As Double, ByVal zp As Double) As SketchSegment
            Return CreateArc(xc, yc, zc, xp, yp, zp, xp, yp, zp, 1)
        End Function

        ' Takes x, y, z for each point in turn.
        Public Function CreateSpline(ByVal pointData As Object) As SketchSegment
            ' pointData must be a Double array, or the cast throws InvalidCastException.
            Return Add(New SketchSpline With {.Points = CType(pointData, Double())})
        End Function

        ' For the user's part: a point in the active sketch.
        Public Function CreatePoint(ByVal x As Double, ByVal y As Double, ByVal z As Double) As SketchPoint
            Dim point As New SketchPoint(model, x, y, z)
            model.ActiveSketch.Points.Add(point)
            Return point
        End Function
    End Class

    Public Class SketchPoint
        Private ReadOnly model As ModelDoc2
        Public ReadOnly Property X As Double
        Public ReadOnly Property Y As Double
        Public ReadOnly Property Z As Double

        Friend Sub New(ByVal model As ModelDoc2, ByVal x As Double, ByVal y As Double, ByVal z As Double)
            Me.model = model
            Me.X = x
            Me.Y = y
            Me.Z = z
        End Sub

        Public Function [Select](ByVal append As Boolean) As Boolean
            model.Select(Me, swSelectType_e.swSelSKETCHPOINTS, append)
            Return True
        End Function
    End Class

    Public MustInherit Class SketchSegment
        Friend Model As ModelDoc2
        Public Property ConstructionGeometry As Boolean

        Public MustOverride Shadows Function [GetType]() As Integer

        Public Function [Select](ByVal append As Boolean) As Boolean
            Model.Select(Me, swSelectType_e.swSelSKETCHSEGS, append)
            Return True
        End Function
    End Class

    Public Class SketchLine
        Inherits SketchSegment
        Public Start, [End] As Double()

        Public Overrides Function [GetType]() As Integer
            Return swSketchSegments_e.swSketchLINE
        End Function
    End Class

    Public Class SketchArc
        Inherits SketchSegment
        Public Center, Start, [End] As Double()
        Public Radius As Double

        Public Overrides Function [GetType]() As Integer
            Return swSketchSegments_e.swSketchARC
        End Function

        Public Function GetRadius() As Double
            Return Radius
        End Function

        Public Function SetRadius(ByVal radius As Double) As Boolean
            Me.Radius = radius
            Return True
        End Function
    End Class

    Public Class SketchSpline
        Inherits SketchSegment
        Public Points As Double()

        Public Overrides Function [GetType]() As Integer
            Return swSketchSegments_e.swSketchSPLINE
        End Function
    End Class

End Namespace
