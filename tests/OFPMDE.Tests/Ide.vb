Imports System.IO
Imports Microsoft.Win32
Imports System.Reflection
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' OFPMDE set up as modStartUp.Main sets it up (globals, keyword files, main frame), and the members
''' of its Friend modules and forms reached by name: menu items clicked, handlers called, modal
''' windows answered from a timer of the thread that shows them.
''' </summary>
Friend Module Ide
    Private Const All As BindingFlags = BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Static Or BindingFlags.Instance
    Private ReadOnly Asm As Assembly = GetType(OFPMDE.CUIProperties).Assembly

    ''' <summary>The text of the last MsgBox answered.</summary>
    Friend Said As String

    ''' <summary>A global of modStartUp (MDIFrame, TopFrame, Docs, giCurDoc, UI, ProjectHandler...).</summary>
    Friend Function G(ByVal name As String) As Object
        Return StartUpTests.Field(name).GetValue(Nothing)
    End Function

    ''' <summary>A procedure of an OFPMDE module, e.g. Run("modFileHandler", "FileOpen", path, False).</summary>
    Friend Function Run(ByVal moduleName As String, ByVal name As String, ByVal ParamArray args() As Object) As Object
        Return Asm.GetType("OFPMDE." & moduleName).GetMethod(name, All).Invoke(Nothing, args)
    End Function

    ''' <summary>A member of a form or class by name: a control, a field, or a method called with args.</summary>
    Friend Function M(ByVal obj As Object, ByVal name As String, ByVal ParamArray args() As Object) As Object
        Dim t As Type = obj.GetType
        Dim p As PropertyInfo = t.GetProperty(name, All)
        If p IsNot Nothing Then Return p.GetValue(obj)
        Dim mi As MethodInfo = t.GetMethod(name, All)
        If mi IsNot Nothing Then Return mi.Invoke(obj, args)
        Do Until t.GetField(name, All) IsNot Nothing
            t = t.BaseType
        Loop
        Return t.GetField(name, All).GetValue(obj)
    End Function

    ''' <summary>Clicks a menu item or button of a form, as the user does.</summary>
    Friend Sub Click(ByVal form As Object, ByVal name As String)
        Dim c As Object = M(form, name)
        If TypeOf c Is MenuItem Then DirectCast(c, MenuItem).PerformClick() Else DirectCast(c, Button).PerformClick()
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Lets the document's code info finish, as it does before a user's next click (a document closed
    ''' before then leaves the frame waiting for it).
    ''' </summary>
    Friend Sub AwaitCodeInfo(ByVal doc As Object)
        Dim t As Date = Now.AddSeconds(30)
        Do
            Application.DoEvents()
        Loop Until M(doc, "m_CIT") Is Nothing OrElse Now > t
    End Sub

    ''' <summary>The current document (Docs(giCurDoc)).</summary>
    Friend Function Doc() As Object
        Return G("Docs")(G("giCurDoc"))
    End Function

    ''' <summary>
    ''' Keys typed one by one into the current document through Mono's keyboard path, as SendKeys
    ''' types into the active window (there is none without a window manager).
    ''' </summary>
    Friend Sub Type(ByVal ParamArray keys() As String)
        Const f As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Static
        Dim box As Control = Doc().RTB
        box.Focus()
        For Each k As String In keys
            GetType(SendKeys).GetMethod("Parse", f).Invoke(Nothing, {k})
            GetType(Control).Assembly.GetType("System.Windows.Forms.XplatUI").GetMethod("SendInput", f).Invoke(Nothing, {box.Handle, GetType(SendKeys).GetField("keys", f).GetValue(Nothing)})
            Application.DoEvents()
        Next
    End Sub

    ''' <summary>
    ''' InitializeGlobals on the files shipped beside the tests (modStartUp's paths, settings at their
    ''' defaults), then the main frame shown.
    ''' </summary>
    Friend Function Start() As Form
        Dim dir As String = Path.GetDirectoryName(GetType(Ide).Assembly.Location) & "\"
        StartUpTests.Field("APP_PATH").SetValue(Nothing, dir)
        StartUpTests.Field("FILEINFO_FILE").SetValue(Nothing, dir & "Data\fileinfo.xml")
        StartUpTests.Field("COMREF_FILE").SetValue(Nothing, dir & "Help\ComRef\Data\comref.xml")
        StartUpTests.Field("Docs").SetValue(Nothing, Nothing)
        StartUpTests.Field("giCurDoc").SetValue(Nothing, 0)
        Assert.True(StartUpTests.LoadDictionaries(dir & "Data\kwddef.ldf"))
        Run("modStartUp", "SetToolTips")
        Run("modStartUp", "LoadMainFrame")
        Dim frame As Form = G("MDIFrame")
        frame.Show()
        Application.DoEvents()
        Return frame
    End Function

    ''' <summary>The frames closed as DestroyGlobals closes them.</summary>
    Friend Sub [Stop]()
        ' The documents' code info ends first, while the frame it fills is there.
        For Each d As Object In If(G("Docs"), New Object() {})
            If d IsNot Nothing Then AwaitCodeInfo(d)
        Next
        Run("modStartUp", "DestroyGlobals")
        Application.DoEvents()
    End Sub

    ''' <summary>Runs answer on the next modal window (a dialog or a MsgBox) once the code shows it.</summary>
    Friend Sub OnModal(ByVal answer As Action(Of Form))
        Dim t As New Timer With {.Interval = 200}
        AddHandler t.Tick, Sub()
                               For Each f As Form In Application.OpenForms
                                   If f.Modal AndAlso f.Visible Then
                                       t.Dispose()
                                       answer(f)
                                       Return
                                   End If
                               Next
                           End Sub
        t.Start()
    End Sub

    ''' <summary>Answers the next MsgBox with a button, keeping its text in Said.</summary>
    Friend Sub AnswerMsgBox(ByVal result As DialogResult)
        Said = Nothing
        OnModal(Sub(f)
                    Said = CStr(f.GetType.GetField("msgbox_text", All).GetValue(f))
                    f.DialogResult = result
                End Sub)
    End Sub

    ''' <summary>Runs body, then puts the user's settings key back as it was (Mono keeps it in the user's home).</summary>
    Friend Sub KeepingSettings(ByVal body As Action)
        Const Key As String = "Software\OFPMDE"
        Dim before As Tree = Tree.Of(Registry.CurrentUser.OpenSubKey(Key))
        Try
            body()
        Finally
            Registry.CurrentUser.DeleteSubKeyTree(Key, False)
            If before IsNot Nothing Then before.WriteTo(Registry.CurrentUser.CreateSubKey(Key))
        End Try
    End Sub

    Private Class Tree
        Private ReadOnly Values As New Dictionary(Of String, Object)
        Private ReadOnly Keys As New Dictionary(Of String, Tree)
        Public Shared Function [Of](ByVal k As RegistryKey) As Tree
            If k Is Nothing Then Return Nothing
            Dim t As New Tree
            For Each n As String In k.GetValueNames : t.Values(n) = k.GetValue(n) : Next
            For Each n As String In k.GetSubKeyNames : t.Keys(n) = [Of](k.OpenSubKey(n)) : Next
            Return t
        End Function
        Public Sub WriteTo(ByVal k As RegistryKey)
            For Each v As KeyValuePair(Of String, Object) In Values : k.SetValue(v.Key, v.Value) : Next
            For Each s As KeyValuePair(Of String, Tree) In Keys : s.Value.WriteTo(k.CreateSubKey(s.Key)) : Next
        End Sub
    End Class

    ''' <summary>A new empty folder under the temp folder.</summary>
    Friend Function TempDir() As String
        Dim dir As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(dir)
        Return dir
    End Function
End Module
