' Host example: does SolidWorks' part with the stand-in API. It opens a part with Front Plane
' selected, loads TeldaNor as SolidWorks would, and, when it loads, clicks its part menu item.
' Usage: TeldaNorHost.exe [revision]   (a supported revision, 32.1.0, by default)
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst

Module Program
    <STAThread>
    Sub Main(ByVal args As String())
        Dim app As New SldWorks()
        If args.Length > 0 Then app.RevisionNumber = args(0)
        app.NewPart().Extension.SelectByID2("Front Plane", "PLANE", 0, 0, 0, False, 0, Nothing, 0)

        Dim addin As New TeldaNor.SwAddin()
        If Not addin.ConnectToSW(app, 1) Then
            Console.WriteLine("TeldaNor did not load: ConnectToSW returned False (SolidWorks " & app.RevisionNumber & ").")
            Return
        End If

        Console.WriteLine("TeldaNor loaded. Menu items:")
        For Each item In app.Menus
            Console.WriteLine("  " & item.Text)
        Next
        Dim gearItem = app.Menus.First(Function(m) m.DocType = swDocumentTypes_e.swDocPART)
        app.RunCallback(gearItem.Callback)
        addin.DisconnectFromSW()
        Console.WriteLine("TeldaNor unloaded.")
    End Sub
End Module
